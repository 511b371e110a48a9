// The album owner field: typing asks the control (its client API callback, "meClientId") for matching
// users ("name(e-mail)%id|..."); picking one keeps its id in the page variable "selectedItem".
function autoComplete(field) {
    if (field.value.length < 1) return;
    dnn.xmlhttp.doCallBack(dnn.getVar('meClientId'), field.value, function (result) {
        var items = [];
        var rows = result ? result.split('|') : [];
        for (var i = 0; i < rows.length; i++) {
            var cut = rows[i].lastIndexOf('%');
            items.push({ text: rows[i].substring(0, cut), id: rows[i].substring(cut + 1) });
        }
        if (items.length == 0) items.push({ text: dnn.getVar('itemNotFound'), id: '' });
        umgSuggest.show(field, items, function (item) { if (item.id) { field.value = item.text; dnn.setVar('selectedItem', item.id); } });
    }, null, null);
}
