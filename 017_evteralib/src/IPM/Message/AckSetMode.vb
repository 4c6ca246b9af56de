' Carries the reply to a set-mode request as four strings: success flag, message text,
' classification and an optional end time. Prepare fills it from a ModeController, GetPayload
' flattens it in a fixed order and Create reads the same positions back, so the two must change
' together.
Imports System.Globalization

Namespace IPM.Message
    ' AckSetMode 
    Public Class AckSetMode
        Inherits AbstractMessage
        Implements IInterProcessMessage

        Public Const CommandName = "AckSetMode"

        Public Property Success As Boolean
        Public Property Message As String
        Public Property Classification As Misc.Classifications
        Public Property LastsUntil As Date?

        Public Sub Create(Payload() As String) Implements IInterProcessMessage.Create
            If Payload Is Nothing Then Throw New ArgumentNullException("Payload")

            Success = Boolean.Parse(Payload(0))
            Message = Payload(1)
            ' CType from a string converts numerically, so element 2 must hold the enum's
            ' underlying number, which is what CStr writes in GetPayload.
            Classification = CType(Payload(2), Misc.Classifications)
            ' An empty fourth element means no end time; otherwise it must match the 14-digit
            ' pattern exactly, so fractions of a second are not carried.
            If String.IsNullOrEmpty(Payload(3)) Then
                LastsUntil = Nothing
            Else
                LastsUntil = Date.ParseExact(Payload(3), "yyyyMMddHHmmss", CultureInfo.InvariantCulture)
            End If
        End Sub

        Public Overrides Function GetPayload() As String() Implements IInterProcessMessage.GetPayload
            Return {CStr(Success),
                    Message,
                    CStr(Classification),
                    If(LastsUntil.HasValue, LastsUntil.Value.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture), String.Empty)}
        End Function

        Public Shared Function Prepare(Mode As ModeController) As AckSetMode
            If Mode Is Nothing Then Throw New ArgumentNullException(NameOf(Mode))

            Dim ret As New AckSetMode
            ret.Success = True
            ret.Message = "OK"
            ret.Classification = Mode.Classification
            ret.LastsUntil = Mode.LastsUntil
            Return ret
        End Function

    End Class

End Namespace
