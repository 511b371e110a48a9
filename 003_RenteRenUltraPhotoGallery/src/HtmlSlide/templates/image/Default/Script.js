umgSlide.start('[MODULEID]', 5000);
