// LanroRex: functions the schedule fields (ScheduleEditorField, ScheduleWorkflow) call from the page.

// The Edit button of a schedule: asks for the start date and writes it into the schedule's
// hidden field sched_start_on_ref_<type> (posted back with the form) and its display.
// dayFirst is "Y" when dates are written day first (dd/mm/yyyy), else "N" (mm/dd/yyyy).
function openDateEditorWindow(schedTypeId, mode, dayFirst) {
    var field = document.getElementById('sched_start_on_ref_' + schedTypeId);
    var display = document.getElementById('sched_display_' + schedTypeId);
    var format = (dayFirst == 'Y') ? 'dd/mm/yyyy' : 'mm/dd/yyyy';
    var current = field ? field.value : '';
    var entered = window.prompt('Start date (' + format + ')', current);
    if (entered == null) {
        return;
    }
    if (entered != '' && !/^\d{1,2}\/\d{1,2}\/\d{4}$/.test(entered)) {
        window.alert('Please enter the date as ' + format + '.');
        return;
    }
    if (field) {
        field.value = entered;
    }
    if (display) {
        display.innerHTML = (entered == '') ? 'Not Specified' : entered;
    }
}
