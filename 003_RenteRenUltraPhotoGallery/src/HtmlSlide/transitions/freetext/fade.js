umgSlide.transitions['freetext[MODULEID]'] = function (element, show) { element.style.transition = 'opacity 0.6s'; element.style.opacity = show ? 1 : 0; };
