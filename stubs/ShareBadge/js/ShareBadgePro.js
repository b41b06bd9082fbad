// Stand-in for ShareBadge Pro (a third-party widget): draws a plain toolbar of share links for the entry.
var shareBadgeEntry = {};
var shareBadgeSites = {
    7: ['Delicious', 'https://del.icio.us/post?url={url}&title={title}'],
    9: ['Digg', 'https://digg.com/submit?url={url}&title={title}'],
    14: ['Facebook', 'https://www.facebook.com/sharer.php?u={url}&t={title}'],
    17: ['Google', 'https://www.google.com/bookmarks/mark?op=edit&bkmk={url}&title={title}'],
    20: ['LinkedIn', 'https://www.linkedin.com/shareArticle?url={url}&title={title}'],
    27: ['Reddit', 'https://reddit.com/submit?url={url}&title={title}'],
    28: ['StumbleUpon', 'https://www.stumbleupon.com/submit?url={url}&title={title}'],
    31: ['Technorati', 'https://technorati.com/faves?add={url}'],
    32: ['Twitter', 'https://twitter.com/intent/tweet?url={url}&text={title}'],
    33: ['E-mail', 'mailto:?subject={title}&body={url}']
};

function initializeShareBadge(name, title, url) {
    shareBadgeEntry = { title: encodeURIComponent(title), url: encodeURIComponent(location.protocol + '//' + location.host + url) };
    document.write('<div id="' + name + '" class="ShareBadge"></div>');
    shareBadgeEntry.toolbar = document.getElementById(name);
}

function addBadgeItem(n) {
    var site = shareBadgeSites[n];
    if (!site) return;
    var link = document.createElement('a');
    link.href = site[1].replace('{url}', shareBadgeEntry.url).replace('{title}', shareBadgeEntry.title);
    link.appendChild(document.createTextNode(site[0]));
    shareBadgeEntry.toolbar.appendChild(link);
    shareBadgeEntry.toolbar.appendChild(document.createTextNode(' '));
}
