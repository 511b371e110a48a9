// The "Html Slideshow" player: shows the slides of a gallery one after another. Each slide is an image
// (class "image", its address in src or largeurl) followed by its title, description, date and link; the
// caption shows the current slide's title and description. In free text mode a slide has no image.
var umgSlide = {
    transitions: {},
    // runs the chosen transition of a kind (image, caption, freetext) on an element, or just shows or hides it
    effect: function (kind, moduleId, element, show) {
        var t = umgSlide.transitions[kind + moduleId];
        if (t) t(element, show); else element.style.opacity = show ? 1 : 0;
    },
    // shows slide 0, then the next one every interval
    cycle: function (count, interval, show) {
        var index = 0;
        if (count == 0) return;
        show(0);
        if (count > 1) setInterval(function () { index = (index + 1) % count; show(index); }, interval);
    },
    start: function (moduleId, interval) {
        var box = document.getElementById('UMGSlide' + moduleId);
        if (!box) return;
        var images = box.getElementsByClassName('image'), caption = document.createElement('div');
        caption.className = 'caption';
        box.appendChild(caption);
        var text = function (image, cls) {
            for (var e = image.nextSibling; e && !(e.className == 'image'); e = e.nextSibling)
                if (e.className == cls) return e.innerHTML;
            return '';
        };
        umgSlide.cycle(images.length, interval, function (i) {
            for (var j = 0; j < images.length; j++) images[j].style.display = j == i ? 'block' : 'none';
            var image = images[i];
            if (!image.getAttribute('src')) image.setAttribute('src', image.getAttribute('largeurl'));
            umgSlide.effect('image', moduleId, image, true);
            caption.innerHTML = '<span class="title">' + text(image, 'title') + '</span><span class="description">' + text(image, 'description') + '</span>';
            umgSlide.effect('caption', moduleId, caption, true);
        });
    },
    // free text mode: a slide is a title and the description, date and link after it, shown in turn
    startText: function (moduleId, interval) {
        var box = document.getElementById('UMGSlide' + moduleId);
        if (!box) return;
        var titles = box.getElementsByClassName('title');
        umgSlide.cycle(titles.length, interval, function (i) {
            for (var j = 0; j < titles.length; j++)
                for (var e = titles[j]; e && (e == titles[j] || e.className != 'title'); e = e.nextElementSibling) {
                    if (e.className == 'umgid') continue;
                    e.style.display = j == i ? 'block' : 'none';
                    if (j == i) { e.style.opacity = 0; setTimeout(umgSlide.effect.bind(null, 'freetext', moduleId, e, true), 0); }
                }
        });
    }
};
