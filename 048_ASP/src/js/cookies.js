// SetCookie, which the page header (PageBase.libHeader) calls to tell the list frames
// (creaza_tabel.aspx) the page that holds them.
function SetCookie(name, value) { document.cookie = name + '=' + escape(value) + '; path=/'; }
