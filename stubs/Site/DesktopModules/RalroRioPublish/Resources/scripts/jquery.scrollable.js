// Stand-in for the jQuery Tools plug-ins the publishing templates call (scrollable with circular and
// mousewheel, tabs with slideshow): the smallest script that does what the pages call. Tabs show one pane
// at a time; the slideshow steps through them (next, prev, play, stop, pause, autoplay).
(function ($) {
    $.fn.scrollable = function () {
        var root = this, api = { circular: function () { return api; }, mousewheel: function () { return api; } };
        root.find('.items').css('white-space', 'nowrap');
        return api;
    };
    $.fn.tabs = function (panes, opts) {
        var root = this, tabs = this.find('a'), all = $(panes), current = 0, handlers = [];
        var api = {
            click: function (i) { current = (i + tabs.length) % Math.max(tabs.length, 1); all.hide().eq(current).show(); tabs.removeClass('current').eq(current).addClass('current'); $.each(handlers, function (n, h) { h(null, current); }); return api; },
            next: function () { return api.click(current + 1); },
            prev: function () { return api.click(current - 1); },
            onClick: function (h) { handlers.push(h); return api; }
        };
        tabs.each(function (i) { $(this).bind((opts && opts.event) || 'click', function () { api.click(i); return false; }); });
        root.data('tabs', api);
        if (all.length) api.click(0);
        root.slideshow = function (o) {
            var timer = null, s = {
                play: function () { if (!timer) timer = setInterval(api.next, (o && o.interval) || 3000); return s; },
                stop: function () { clearInterval(timer); timer = null; return s; }
            };
            s.pause = s.stop;
            if (o && o.next) $(o.next).click(function () { api.next(); return false; });
            if (o && o.prev) $(o.prev).click(function () { api.prev(); return false; });
            root.data('slideshow', s);
            if (o && o.autoplay) s.play();
            return root;
        };
        return root;
    };
})(window.jQuery);
