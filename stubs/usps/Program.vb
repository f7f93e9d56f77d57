' Stand-in for the USPS Web Tools address Verify API: an HTTP server on 127.0.0.1 that answers
' from an address file, one "STREET|CITY|STATE|ZIP" a line. An address matches an entry when the
' ZIP, house number and street name agree, letter case and the street suffix's spelling aside.
' Usage: mono Usps.exe PORT ADDRESS_FILE
Module Program

    Private entries As String()()

    Sub Main(ByVal args As String())
        entries = IO.File.ReadAllLines(args(1)).Where(Function(line) line <> "").Select(Function(line) line.Split("|"c)).ToArray
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim body = Text.Encoding.UTF8.GetBytes(Verify(XElement.Parse(context.Request.QueryString("XML"))).ToString)
            context.Response.ContentType = "text/xml"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ' Upper case, no dots, and the short form of a suffix.
    Private Function Normal(ByVal street As String) As String
        Dim words = street.ToUpper.Replace(".", "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        For i = 0 To words.Length - 1
            Select Case words(i)
                Case "STREET" : words(i) = "ST"
                Case "AVENUE" : words(i) = "AVE"
                Case "ROAD" : words(i) = "RD"
            End Select
        Next
        Return String.Join(" ", words)
    End Function

    Private Function Verify(ByVal request As XElement) As XElement
        Dim response = <AddressValidateResponse/>
        For Each adr In request.<Address>
            Dim street = Normal(adr.<Address2>.Value)
            Dim entry = entries.FirstOrDefault(Function(e) e(3) = adr.<Zip5>.Value AndAlso Normal(e(0)) = street)
            If entry Is Nothing Then
                response.Add(<Address ID=<%= adr.@ID %>><Error><Description>Address Not Found.</Description></Error></Address>)
            Else
                Dim apartment = adr.<Address1>.Value.ToUpper
                response.Add(<Address ID=<%= adr.@ID %>>
                                 <%= If(apartment <> "", <Address1><%= apartment %></Address1>, Nothing) %>
                                 <Address2><%= entry(0) %></Address2>
                                 <City><%= entry(1) %></City>
                                 <State><%= entry(2) %></State>
                                 <Zip5><%= entry(3) %></Zip5>
                                 <Zip4/>
                             </Address>)
            End If
        Next
        Return response
    End Function

End Module
