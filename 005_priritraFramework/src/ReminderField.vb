Imports System.Web
Imports System.Web.UI.WebControls
Imports priritra.Framework.WebAppManager

''' <summary>
''' Field user interface for schedule reminders.
''' </summary>
Friend NotInheritable Class ReminderField
  Inherits EditField

  Public IsReminderEnabled As Boolean = True

  ''' <summary>
  ''' Creates the reminder field for a schedule.
  ''' </summary>
  ''' <param name="sName">Field name.</param>
  ''' <param name="cApplication">Data to which the field relates.</param>
  ''' <param name="cSecCtx">The session context applied to the request.</param>
  ''' <param name="oRefreshEvent">Screen that holds the field.</param>
  Public Sub New(ByVal sName As String, _
                 ByVal cApplication As DataNode, _
                 ByVal cSecCtx As SessionContext, _
                 ByVal oRefreshEvent As ScreenBase)
    MyBase.New(sName, DataNode.QualifyWithHash("wf_schedule", "sched_id"), cApplication, True, cSecCtx, oRefreshEvent)

  End Sub

  ''' <summary>Nothing is posted back for this field.</summary>
  Public Overrides Sub LoadPostedValue(ByVal oRequest As System.Web.HttpRequest)

  End Sub

  ''' <summary>
  ''' Render the reminder image for the current schedule.
  ''' </summary>
  Public Overrides Sub ApplyStyle(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    Dim oReminderImage As Image = New Image

    ' Only reminder_type "N" means no reminder; any other value, including empty, shows the normal
    ' reminder icon.
    If Entity.GetText("reminder_type") = "N" Then 'No reminder
      ' With no reminder, monitor_mand "Y" picks the required icon; any other value picks the
      ' empty icon.
      If Entity.GetText("monitor_mand") = "Y" Then
        oReminderImage.ImageUrl = "skins/" & WebAppSkin.SkinName & "/reminderrequired.gif"
      Else
        oReminderImage.ImageUrl = "skins/" & WebAppSkin.SkinName & "/remindernull.gif"
      End If
    Else
      oReminderImage.ImageUrl = "skins/" & WebAppSkin.SkinName & "/reminder.gif"
    End If
    ' The ID ends with sched_type_id, so two reminder fields for the same schedule type on one
    ' page get the same ID.
    oReminderImage.ID = "sched_reminder_image_" & Entity.GetRawValue("sched_type_id").ToString
    cTextbox.Controls.Add(oReminderImage)
  End Sub

  ''' <summary>
  ''' Render the current object's user interface to the browser.
  ''' </summary>
  Protected Overrides Sub RenderEditor(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    ' The editor shows the same image as ApplyStyle; nothing here is editable.
    Me.ApplyStyle(cTextbox)
  End Sub
End Class
