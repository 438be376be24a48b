// LanroRex: functions the contract search screen (ContractSearchPage) calls from the page.

// Finds the form element whose id or name ends with the given field name (the ids are
// "edit_" + the field's qualified name).
function findSearchField(tagName, fieldName) {
    var list = document.getElementsByTagName(tagName);
    for (var i = 0; i < list.length; i++) {
        var key = list[i].id || list[i].name || '';
        if (key.length >= fieldName.length && key.substring(key.length - fieldName.length) == fieldName) {
            return list[i];
        }
    }
    return null;
}

// The search line number N of a search_type_N / search_mode_N list.
function searchLineOf(element) {
    var m = /_(\d+)$/.exec(element.id || element.name || '');
    return m ? m[1] : null;
}

// Lets only digits into the contract id and N days boxes.
function allowDigitsOnly() {
    var e = window.event;
    if (!e) {
        return;
    }
    var code = e.which || e.keyCode;
    if (code >= 32 && (code < 48 || code > 57)) {
        if (e.preventDefault) {
            e.preventDefault();
        }
        e.returnValue = false;
    }
}

function onContractIdKeypress() {
    allowDigitsOnly();
}

function onNDaysKeypress() {
    allowDigitsOnly();
}

// A new search field empties the value boxes of its line.
function OnSearchTypeChanged(list) {
    var n = searchLineOf(list);
    if (n == null) {
        return;
    }
    var from = findSearchField('input', 'search_value_' + n);
    var to = findSearchField('input', 'search_value_to_' + n);
    if (from) {
        from.value = '';
    }
    if (to) {
        to.value = '';
    }
}

// "is between" shows the "and" label and the second value box of the line; any other mode hides them.
function OnSearchModeChanged(list) {
    var n = searchLineOf(list);
    if (n == null) {
        return;
    }
    var between = (list.options[list.selectedIndex].value == 'BETWEEN');
    var label = document.getElementById('totext_' + n);
    var to = findSearchField('input', 'search_value_to_' + n);
    if (label) {
        label.className = between ? 'editfieldtitle' : 'editfieldvalueinvisible';
    }
    if (to) {
        to.className = between ? 'editfieldvalue' : 'editfieldvalueinvisible';
    }
}

// Checked before the Search link posts: the contract id and N days must be whole numbers.
function ValidateOnSearchClick() {
    var id = findSearchField('input', 'contract_id');
    if (id && id.value != '' && !/^\d+$/.test(id.value)) {
        window.alert('The contract ID must be a number.');
        return false;
    }
    var ndays = findSearchField('input', 'ndays');
    if (ndays && ndays.value != '' && !/^\d+$/.test(ndays.value)) {
        window.alert('The number of days must be a number.');
        return false;
    }
    return true;
}
