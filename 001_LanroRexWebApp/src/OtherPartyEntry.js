// LanroRex: functions the counterparty step of the contract wizard (CounterpartySelectionSection)
// calls from the page. The list and the free-text box clear each other, so only one names the counterparty.

function findOtherPartyField(tagName, fieldName) {
    var list = document.getElementsByTagName(tagName);
    for (var i = 0; i < list.length; i++) {
        var key = list[i].id || list[i].name || '';
        if (key.length >= fieldName.length && key.substring(key.length - fieldName.length) == fieldName) {
            return list[i];
        }
    }
    return null;
}

// A counterparty picked from the list empties the "new counterparty" box.
function ClearOtherPartyName() {
    var box = findOtherPartyField('input', 'OtherPartyName');
    if (box) {
        box.value = '';
    }
}

// Typing a new counterparty resets the list to its prompt.
function ClearOtherPartyList() {
    var list = findOtherPartyField('select', 'other_party_id');
    if (list) {
        list.selectedIndex = 0;
    }
}
