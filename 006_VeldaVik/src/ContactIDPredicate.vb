' Matches Contact objects against one identifier: the constructor decides once whether it is an
' integer, and FindContact then compares either Index or the text fields.
Option Compare Text
Option Explicit On
Option Strict On
Option Infer On

Imports System

Public Class ContactIDPredicate

#Region "Variables"

   Private ContactID As String = ""
   Private Index As Integer
   Private IndexValid As Boolean
#End Region

   Public Sub New(ByVal ContactID As String)
      Me.ContactID = ContactID
      Try
         ' A non-numeric ID throws here and is swallowed, which leaves IndexValid False so text
         ' matching is used.
         Index = Integer.Parse(ContactID)
         IndexValid = True
      Catch
      End Try
   End Sub

   Public Function FindContact(ByVal obj As Contact) As Boolean
      If IndexValid Then
         Return obj.Index.Equals(Index)
      Else
         ' UserID is case-sensitive; the email and then UserTag (ProEdition only) ignore case.
         FindContact = obj.UserID.Equals(ContactID, StringComparison.CurrentCulture)
         If Not FindContact Then
            FindContact = obj.EmailAddress.Equals(ContactID, StringComparison.CurrentCultureIgnoreCase)
         End If
         If Not FindContact And ProductOptionCode = ProductOptionCodes.ProEdition Then
            FindContact = obj.UserTag.Equals(ContactID, StringComparison.CurrentCultureIgnoreCase)
         End If
      End If
   End Function

End Class
