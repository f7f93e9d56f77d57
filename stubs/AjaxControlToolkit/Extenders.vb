' Stand-in for the AjaxControlToolkit extenders that the markup uses (the toolkit is not served
' here). They render no script: the watermark becomes the target box's placeholder, and the
' callout leaves the validator to show its own message.
Namespace AjaxControlToolkit

    Public MustInherit Class ExtenderControlBase
        Inherits System.Web.UI.Control

        Public Property TargetControlID As String
    End Class

    Public Class TextBoxWatermarkExtender
        Inherits ExtenderControlBase

        Public Property WatermarkText As String

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            CType(NamingContainer.FindControl(TargetControlID), WebControl).Attributes("placeholder") = WatermarkText
        End Sub
    End Class

    Public Class ValidatorCalloutExtender
        Inherits ExtenderControlBase
    End Class

End Namespace
