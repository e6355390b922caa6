// The web client's own client functions, which the code-behind writes calls of into the pages
// (generateFramePage and its partial files); loaded by generateFramePage.aspx after jQuery.

// The table bar: its frame __OSWEBCL_TableNavibar (generateFrames) takes the table in its hidden field selectedTable
// and posts btnUpdateButtons. A page shown without the frameset (no bar) leaves it.
function tableNavibarField() {
    var bar = top.frames['__OSWEBCL_TableNavibar'];
    return bar ? bar.document.getElementById('selectedTable') : null;
}

function UpdateCurrentTable(table) {
    var field = tableNavibarField();
    if (!field) return;
    field.value = table;
    field.ownerDocument.getElementById('btnUpdateButtons').click();
}

// Only when the bar stands on another table: a click in the page calls it from each of its panels.
function SetCurrentTable(table) {
    var field = tableNavibarField();
    if (field && field.value !== table) UpdateCurrentTable(table);
}

// The document menu's delete: the page's hidden field documentField takes the field, and delDocument posts.
function jsdelDocument(field) {
    document.getElementById('documentField').value = field;
    document.getElementById('delDocument').click();
}

// Shows the context menu (rendered hidden) at the pointer; the next click elsewhere hides it.
function showMenu(menu, event) {
    var list = document.getElementById(menu);
    list.style.position = 'fixed';
    list.style.zIndex = 1000;
    list.style.left = event.clientX + 'px';
    list.style.top = event.clientY + 'px';
    list.style.display = 'block';
    document.addEventListener('click', function hide(e) {
        if (e === event) return;
        list.style.display = 'none';
        document.removeEventListener('click', hide);
    });
}
