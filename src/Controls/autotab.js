// Moves the cursor to nextField when a key typed into field fills it to len characters.
var tabNextLength;

function TabNext(field, evt, len, nextField) {
    if (evt == 'down') {
        tabNextLength = field.value.length;
    } else if (nextField && tabNextLength < len && field.value.length >= len) {
        nextField.focus();
    }
}
