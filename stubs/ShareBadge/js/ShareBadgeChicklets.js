// Stand-in for ShareBadge's chicklets script (a third-party widget): the toolbar needs nothing from it.
