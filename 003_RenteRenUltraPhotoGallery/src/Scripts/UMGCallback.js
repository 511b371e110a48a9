// Saves the fields of one item of an editing list through the control's client API callback:
// "save|<id>|<field>|<field>..." with the values of the inputs named in fields, found in the item (row).
function umgCallbackSave(button, controlId, id, fields) {
    var row = button;
    while (row && !(row.tagName == 'TR' || row.tagName == 'TD' && row.getAttribute('data-item'))) row = row.parentNode;
    var arg = 'save|' + id;
    for (var i = 0; i < fields.length; i++) arg += '|' + row.querySelector('[data-field="' + fields[i] + '"]').value;
    dnn.xmlhttp.doCallBack(controlId, arg, function () { button.value = button.getAttribute('data-saved') || 'Saved'; }, null, function (t) { alert(t); });
    return false;
}
