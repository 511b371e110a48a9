umgSlide.startText('[MODULEID]', 5000);
