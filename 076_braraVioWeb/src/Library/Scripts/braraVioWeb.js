// The web client's own client functions, which the code-behind writes calls of into the pages
// (generateFramePage and its partial files); loaded by generateFramePage.aspx after jQuery.

// The table bar: its frame __OSWEBCL_TableNavibar (generateFrames) takes the table in its hidden field selectedTable
// and posts one of its buttons (the bar's buttons follow selectedTable on any post). A page shown without the
// frameset (no bar) leaves it.
function postTableNavibar(table, button, always) {
    var bar = top.frames['__OSWEBCL_TableNavibar'];
    var field = bar ? bar.document.getElementById('selectedTable') : null;
    if (!field || (!always && field.value === table)) return;
    field.value = table;
    bar.document.getElementById(button).click();
}

// After the page reloaded its table (ReloadTableNavibar): btnUpdateButtons.
function UpdateCurrentTable(table) {
    postTableNavibar(table, 'btnUpdateButtons', true);
}

// A click in the page, and one second after it is ready, only when the bar stands on another table: btnUpdateIndex,
// which fills the bar's index box with that table's indexes (nothing else fills it).
function SetCurrentTable(table) {
    postTableNavibar(table, 'btnUpdateIndex', false);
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

// show_calendar (DateTime boxes) and show_calendar2 (Date boxes), called by the form page's date boxes with
// 'document.FormPage.<id>' and the box's text: a month below the box (< and > turn it); the day picked is written
// into the box as dd.MM.yyyy (show_calendar keeps the box's time, HH:mm:ss) and the box's onchange runs.
function show_calendar(fieldRef, value) { pickDay(fieldRef, value, true); }

function show_calendar2(fieldRef, value) { pickDay(fieldRef, value, false); }

function pickDay(fieldRef, value, keepTime) {
    var field = document.forms.FormPage.elements[fieldRef.split('.').pop()];
    var shown = /^(\d\d)\.(\d\d)\.(\d{4})/.exec(value), month = shown ? new Date(shown[3], shown[2] - 1, 1) : new Date();
    var two = function (n) { return (n < 10 ? '0' : '') + n; };
    month.setDate(1);
    $('#braraVioCalendar').remove();
    var box = $('<div id="braraVioCalendar" style="position:absolute;z-index:1000;background:#fff;border:1px solid #999"></div>')
        .css({ left: $(field).offset().left, top: $(field).offset().top + $(field).outerHeight() }).appendTo(document.body);
    var draw = function () {
        var first = (month.getDay() + 6) % 7, days = new Date(month.getFullYear(), month.getMonth() + 1, 0).getDate();
        var html = '<a href="#" data-step="-1">&lt;</a> ' + two(month.getMonth() + 1) + '.' + month.getFullYear() + ' <a href="#" data-step="1">&gt;</a>' +
            '<table><tr><th>Mo</th><th>Di</th><th>Mi</th><th>Do</th><th>Fr</th><th>Sa</th><th>So</th></tr><tr>' + new Array(first + 1).join('<td></td>');
        for (var day = 1; day <= days; day++) html += '<td><a href="#" data-day="' + day + '">' + day + '</a></td>' + ((first + day) % 7 ? '' : '</tr><tr>');
        box.html(html + '</tr></table>');
    };
    box.on('click', 'a', function () {
        if ($(this).data('step')) {
            month.setMonth(month.getMonth() + $(this).data('step'));
            draw();
            return false;
        }
        var date = two($(this).data('day')) + '.' + two(month.getMonth() + 1) + '.' + month.getFullYear();
        field.value = keepTime ? date + (value.length > 10 ? value.substring(10) : ' 00:00:00') : date;
        box.remove();
        if (field.onchange) field.onchange();
        return false;
    });
    draw();
}

// ToggleEveryCheckbox, the onclick of the form page's check boxes: every check box of the control (its input's
// groupName) takes the clicked box's state.
function ToggleEveryCheckbox(box, control) {
    $('input[groupName="' + control + '"]').prop('checked', box.checked);
}

// SelectTab, the onclick of a radio list that changes the tab page (ChangeRegister_): the page view of that index is
// shown by a click on its tab (the tabs name their page views' container in their onclick), and that tab is selected.
function SelectTab(multiPage, tabStrip, index) {
    var tab = $('a[onclick*="getElementById(\'' + multiPage + '\')"]').eq(+index);
    tab[0].click();
    tab.parent().addClass('selected').siblings().removeClass('selected');
}
