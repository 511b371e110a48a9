// Stand-in for the jscolor colour picker (1.x, fields of class "color"; the registries serve only other libraries of that name).
// The colour fields (class "color"): a field shows its colour (six hex digits) as its background.
(function () {
    var paint = function (f) { if (/^[0-9a-fA-F]{6}$/.test(f.value)) f.style.backgroundColor = '#' + f.value; };
    var init = function () {
        var fields = document.querySelectorAll('input.color');
        for (var i = 0; i < fields.length; i++) { paint(fields[i]); fields[i].onkeyup = function () { paint(this); }; }
    };
    if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', init); else init();
})();
