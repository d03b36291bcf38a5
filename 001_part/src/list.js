// Client script shared by the list pages: row selection, user messages and the end confirmation.
var listGrids = { sprList: 'hidSelectedIndex', sprSelectTown: 'hidTownSelectedIndex',
    sprSelectWard: 'hidWardSelectedIndex', sprHistory: 'hidHistorySelectedIndex' };

function listDataRows(table) {
    var rows = [];
    for (var i = 0; i < table.rows.length; i++) {
        if (table.rows[i].getElementsByTagName('td').length > 0) rows.push(table.rows[i]);
    }
    return rows;
}

function listSelectRow(table, hidden, index) {
    var rows = listDataRows(table);
    for (var i = 0; i < rows.length; i++) {
        rows[i].className = (i === index) ? 'cssSelectedRow' : '';
    }
    hidden.value = index;
}

function listEnd() {
    if (confirm('終了しますか？')) document.getElementById('btnConfirmOk').click();
    return false;
}

window.addEventListener('load', function () {
    Object.keys(listGrids).forEach(function (id) {
        var table = document.getElementById(id);
        var hidden = document.getElementById(listGrids[id]);
        if (!table || !hidden) return;
        listDataRows(table).forEach(function (row, index) {
            row.addEventListener('click', function () { listSelectRow(table, hidden, index); });
        });
        var selected = parseInt(hidden.value, 10);
        if (selected >= 0) listSelectRow(table, hidden, selected);
    });
    var message = document.getElementById('hidMessage');
    if (message && message.value.length > 0) {
        var text = message.value;
        message.value = '';
        alert(text);
    }
});
