// Stand-in for the Highslide JS lightbox (no registry serves it).
// The lightbox the presentations call (hs.expand): the linked image, or HTML, over the page with its
// caption, in the outline (outlineType) and wrapper class (wrapperClassName) the page sets; a click closes it.
var hs = {
    graphicsDir: '', outlineType: null, wrapperClassName: '', showCredits: false,
    show: function (inner, caption) {
        var box = document.createElement('div');
        box.className = 'highslide-overlay ' + (hs.outlineType || '') + ' ' + hs.wrapperClassName;
        box.style.cssText = 'position:fixed;left:0;top:0;right:0;bottom:0;background:rgba(0,0,0,.75);z-index:10000;text-align:center;padding-top:40px;color:#fff;cursor:pointer';
        box.innerHTML = inner + '<div class="highslide-caption">' + (caption || '') + '</div>';
        box.onclick = function () { document.body.removeChild(box); };
        document.body.appendChild(box);
        return false;
    },
    expand: function (a, options) {
        return hs.show('<img src="' + a.getAttribute('href') + '" style="max-width:90%;max-height:80%" />', options && options.captionText);
    },
    htmlExpand: function (a, options, html) {
        return hs.show(html || '', options && options.captionText);
    },
    addSlideshow: function () { }
};
