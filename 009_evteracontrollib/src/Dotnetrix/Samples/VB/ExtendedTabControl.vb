' Extends the tab control so its tab strip can be hidden and the pages fill the whole control.
' Turning HideTabs on forces Multiline on and reapplies the styles. The shadowed Multiline keeps
' reporting and setting true while tabs are hidden. DisplayRectangle gives the page bounds: the
' full size when tabs are hidden, otherwise the area left after the tab rows.
Imports System.ComponentModel
Imports System.Drawing

Namespace Dotnetrix.Samples.VB
<ToolboxBitmapAttribute(GetType(TabControl))>
Public Class ExtendedTabControl
    Inherits TabControl
    Private m_HideTabs As Boolean

    <System.ComponentModel.DefaultValue(False)>
    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)>
    Public Property HideTabs() As Boolean
        Get
            Return m_HideTabs
        End Get
        Set(ByVal value As Boolean)
            If m_HideTabs <> value Then
                m_HideTabs = value

                If value Then
                    Multiline = True
                End If

                MyBase.UpdateStyles()
            End If
        End Set
    End Property

    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)>
    Public Shadows Property Multiline() As Boolean
        Get
            If HideTabs Then
                Return True
            Else
                Return MyBase.Multiline
            End If
        End Get
        Set(ByVal value As Boolean)
            ' While tabs are hidden any assignment becomes true. Because the property is Shadows,
            ' code holding a plain TabControl reference reaches the base property directly.
            If HideTabs Then
                MyBase.Multiline = True
            Else
                MyBase.Multiline = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayRectangle() As System.Drawing.Rectangle
        Get
            If HideTabs Then
                Return New Rectangle(0, 0, Width, Height)
            Else
                ' Tab thickness is ItemSize.Height for horizontal strips and ItemSize.Width for
                ' vertical ones.
                Dim nTabHeight As Integer
                If Alignment = TabAlignment.Top OrElse Alignment = TabAlignment.Bottom Then
                    nTabHeight = ItemSize.Height
                Else
                    nTabHeight = ItemSize.Width
                End If

                Dim nHeight As Integer
                ' Example: Normal appearance, thickness 18 and RowCount 2 give 5 + 36 = 41, so a
                ' Top strip yields Rectangle(4, 41, Width - 8, Height - 45). Buttons appearance
                ' gives (3 + 18) * 2 = 42.
                If Appearance = TabAppearance.Normal Then
                    nHeight = 5 + (nTabHeight * RowCount)
                Else
                    nHeight = (3 + nTabHeight) * RowCount
                End If

                ' Each case keeps a 4-pixel margin on the three edges away from the tabs.
                Select Case Alignment
                    Case TabAlignment.Top
                        Return New Rectangle(4, nHeight, Width - 8, Height - nHeight - 4)
                    Case TabAlignment.Bottom
                        Return New Rectangle(4, 4, Width - 8, Height - nHeight - 4)
                    Case TabAlignment.Left
                        Return New Rectangle(nHeight, 4, Width - nHeight - 4, Height - 8)
                    Case TabAlignment.Right
                        Return New Rectangle(4, 4, Width - nHeight - 4, Height - 8)
                End Select

                Return New Rectangle()
            End If
        End Get
    End Property

End Class
End Namespace
