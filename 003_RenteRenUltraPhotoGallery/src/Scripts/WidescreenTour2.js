// The tour the WidescreenTour2 presentation calls: one album's photos (div.photo with image, title and
// description attributes) shown one after another, with a menu of the albums.
(function ($) {
    $.fn.WidescreenTour2 = function (o) {
        o = $.extend({ autoPlay: false, loopPlay: false, playSpeed: 4000 }, o);
        return this.each(function () {
            var box = $(this), stage = $('<div class="stage"><img class="image" /><div class="caption"></div></div>').appendTo(box), menu = $('<div class="menu"></div>').appendTo(box), photos = $(), index = 0;
            var show = function (i) {
                if (!photos.length) return;
                index = (i + photos.length) % photos.length;
                var p = photos.eq(index);
                stage.find('.image').attr('src', p.attr('image')).attr('alt', p.attr('title'));
                stage.find('.caption').text(p.attr('title') || '');
            };
            var open = function (album) { photos = album.children('.photo'); show(0); };
            box.children('.album').hide().each(function () {
                var album = $(this);
                $('<a href="javascript:void(0)"></a>').text(album.attr('title')).appendTo(menu).click(function () { open(album); });
            });
            open(box.children('.album').first());
            stage.click(function () { show(index + 1); });
            if (o.autoPlay) setInterval(function () { if (o.loopPlay || index < photos.length - 1) show(index + 1); }, o.playSpeed);
        });
    };
})(jQuery);
