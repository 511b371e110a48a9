// Stand-in for the showcase slideshow plug-in (awShowcase) the Cassiopeia template calls: shows one slide at
// a time with previous/next arrows and, when auto is set, steps every interval milliseconds.
(function ($) {
    $.fn.awShowcase = function (o) {
        var slides = this.children('.showcase-slide'), i = 0, root = this;
        function show(n) { i = (n + slides.length) % Math.max(slides.length, 1); slides.hide().eq(i).show(); }
        if (o && o.arrows) {
            $('<a href="#" class="showcase-arrow-previous">&lt;</a>').click(function () { show(i - 1); return false; }).appendTo(root);
            $('<a href="#" class="showcase-arrow-next">&gt;</a>').click(function () { show(i + 1); return false; }).appendTo(root);
        }
        if (o && o.auto) setInterval(function () { show(i + 1); }, o.interval || 3000);
        show(0);
        return this;
    };
})(window.jQuery);
