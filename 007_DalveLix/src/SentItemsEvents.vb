' Handles add, change and remove events from an Outlook items collection, and returns at once
' while the module's AddInEnabled flag is off. An added mail item is traced. If
' ExplorerMBSaveOriginal's State is True, a stored entry ID in the ptporiginalid user property
' locates an earlier message, which is attached to the new mail and then deleted. Changes and
' removals are only traced. Every handler works through the AddinModule given to the constructor,
' which supplies the enabled flag, the State toggle and the Outlook namespace.
Option Compare Text
Imports System.Runtime.InteropServices

Public Class SentItemsEvents
    Inherits AddinExpress.MSO.ADXOutlookItemsEvents
    ''' <summary>
    ''' Set once in the constructor and read by every handler for AddInEnabled,
    ''' ExplorerMBSaveOriginal and OutLookNS.
    ''' </summary>
    Private AddInModule As AddinModule


    Public Sub New(ByVal ADXModule As AddinModule)
        MyBase.New(ADXModule)
        Me.AddInModule = ADXModule
    End Sub

    Public Overrides Sub ProcessItemAdd(ByVal Item As Object)
        Dim i As Integer
        Dim newmail As Outlook.MailItem = Nothing
        Dim origmail As Outlook.MailItem = Nothing
        Dim origid As String = Nothing
        Dim propitem As Outlook.UserProperty = Nothing
        Dim rmtmail As Outlook.MailItem = Nothing
        If Not Me.AddInModule.AddInEnabled Then
            Return
        End If
        Util.MyTrace(TraceLevel.Info, "itemclass=" + [Enum].GetName(GetType(Outlook.OlObjectClass), Item.class))
        ' Items whose class is not olMail stop here, so the CType below only runs on mail items.
        If Item.class <> Outlook.OlObjectClass.olMail Then
            Return
        End If
        newmail = CType(Item, Outlook.MailItem)
        Util.MyTrace(TraceLevel.Info, "mailid=" + newmail.EntryID.ToString())
        Util.MyTrace(TraceLevel.Info, _
                     "to=" + newmail.To() + ",from=" + newmail.SenderName() + _
                     ",subj=" + newmail.Subject() + ",ct=" + newmail.CreationTime.ToString() + _
                     ",so=" + newmail.SentOn.ToString() + ",ur=" + newmail.UnRead.ToString() + _
                     ",sf=" + newmail.Sent.ToString() + ",su=" + newmail.Submitted.ToString())
        If Me.AddInModule.ExplorerMBSaveOriginal.State = True Then
            ' UserProperties is 1-based, and the For bound is read only once at the start, so the
            ' loop exits right after Remove(i) shifts the later entries down.
            For i = 1 To newmail.UserProperties.Count
                propitem = newmail.UserProperties.Item(i)
                Util.MyTrace(TraceLevel.Info, propitem.Name + "=" + propitem.Value.ToString())
                If propitem.Name.Equals("ptporiginalid", StringComparison.InvariantCultureIgnoreCase) = True Then
                    origid = CType(propitem.Value, String)
                    newmail.UserProperties.Remove(i)
                    Marshal.ReleaseComObject(propitem)
                    propitem = Nothing
                    Exit For
                End If
                Marshal.ReleaseComObject(propitem)
                propitem = Nothing
            Next
            ' origid stays Nothing when no ptporiginalid property exists, and then the mail is
            ' neither changed nor saved.
            If Not origid Is Nothing Then
                Util.MyTrace(TraceLevel.Info, "Locating PTPOriginalID=" + origid)
                Try
                    origmail = CType(Me.AddInModule.OutLookNS.GetItemFromID(origid), Outlook.MailItem)
                Catch ex As Exception
                    Util.MyTrace(TraceLevel.Info, ex.ToString())
                    ' If the lookup fails, the mail is still saved so that the removal of the
                    ' property above is kept, and origmail stays Nothing so nothing is attached.
                    newmail.Save()
                End Try
                If Not origmail Is Nothing Then
                    Util.MyTrace(TraceLevel.Info, "Attaching PTPOriginalID=" + origid)

                    Try
                        ' A full copy of the original is attached at position 1 under the name
                        ' Original Message, and the mail is saved before the delete so the copy is
                        ' stored first.
                        newmail.Attachments.Add(origmail, Outlook.OlAttachmentType.olByValue, 1, "Original Message")
                        newmail.Save()
                        origmail.Delete()
                        ' After the first Delete, the same entry ID is resolved again and that
                        ' item is deleted too; any failure in this block is only traced.
                        rmtmail = CType(Me.AddInModule.OutLookNS.GetItemFromID(origid), Outlook.MailItem)
                        rmtmail.Delete()
                        Marshal.ReleaseComObject(rmtmail)
                        rmtmail = Nothing
                    Catch ex As Exception
                        Util.MyTrace(TraceLevel.Info, ex.ToString())
                    End Try
                    Marshal.ReleaseComObject(origmail)
                    origmail = Nothing
                End If
            End If
            Marshal.ReleaseComObject(newmail)
            newmail = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Only traces the changed mail's fields; exceptions raised while reading them inside the Try
    ''' are caught and traced.
    ''' </summary>
    Public Overrides Sub ProcessItemChange(ByVal Item As Object)
        Dim m As Outlook.MailItem

        If Not Me.AddInModule.AddInEnabled Then
            Return
        End If
        Util.MyTrace(TraceLevel.Info, "itemclass=" + [Enum].GetName(GetType(Outlook.OlObjectClass), Item.class))
        If Item.class <> Outlook.OlObjectClass.olMail Then
            Return
        End If
        Try
            m = CType(Item, Outlook.MailItem)
            Util.MyTrace(TraceLevel.Info, "mailid=" + m.EntryID.ToString())
            Util.MyTrace(TraceLevel.Info, _
                         "to=" + m.To() + ",from=" + m.SenderName() + _
                         ",subj=" + m.Subject() + ",ct=" + m.CreationTime.ToString() + _
                         ",so=" + m.SentOn.ToString() + ",ur=" + m.UnRead.ToString() + _
                         ",sf=" + m.Sent.ToString() + ",su=" + m.Submitted.ToString())
            Marshal.ReleaseComObject(m)
            m = Nothing
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Info, ex.ToString())
        End Try
    End Sub


    Public Overrides Sub ProcessItemRemove()
        If Not Me.AddInModule.AddInEnabled Then
            Return
        End If
        ' The remove event receives no item, so only an empty trace line is written.
        Util.MyTrace(TraceLevel.Info, "")
    End Sub
End Class
