// A list of suggestions under a text field: show(field, items, pick) lists them; a click picks one.
var umgSuggest = {
    show: function (field, items, pick) {
        var list = document.getElementById(field.id + '_suggest');
        if (!list) {
            list = document.createElement('div');
            list.id = field.id + '_suggest';
            list.className = 'UMGSuggestions';
            field.parentNode.insertBefore(list, field.nextSibling);
        }
        list.innerHTML = '';
        for (var i = 0; i < items.length; i++) (function (item) {
            var a = document.createElement('a');
            a.href = 'javascript:void(0)';
            a.style.display = 'block';
            a.appendChild(document.createTextNode(item.text));
            a.onclick = function () { pick(item); list.innerHTML = ''; };
            list.appendChild(a);
        })(items[i]);
    }
};
