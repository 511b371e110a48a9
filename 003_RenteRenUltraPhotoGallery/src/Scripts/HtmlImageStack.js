// The image stack the HtmlImageStack presentation calls: its items lie on each other and the top one goes
// to the bottom on a click or, with autoPlay, every playSpeed milliseconds; showCaption shows its title.
(function ($) {
    $.fn.HtmlImageStack = function (o) {
        o = $.extend({ autoPlay: false, showCaption: false, playSpeed: 3000, backgroundColor: '' }, o);
        return this.each(function () {
            var box = $(this), items = box.children('.media'), top = 0;
            if (o.backgroundColor) box.css('background-color', '#' + o.backgroundColor);
            var show = function () {
                items.each(function (i) { var k = (i - top + items.length) % items.length; $(this).css({ position: 'absolute', left: k * 6, top: k * 6, zIndex: items.length - k }); });
                items.find('.title, .description').hide();
                if (o.showCaption) items.eq(top).find('.title').show();
            };
            var next = function () { top = (top + 1) % items.length; show(); };
            show();
            box.on('click', '.media', next);
            if (o.autoPlay && items.length > 1) setInterval(next, o.playSpeed);
        });
    };
})(jQuery);
