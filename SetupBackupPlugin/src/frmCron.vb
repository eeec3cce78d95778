' Lets the user pick a cron-style schedule through five list boxes (minutes, hours, day of month,
' month, weekday), each with an "every" check box. Setting Tempo parses a tab-separated five-field
' string into the controls, and reading Tempo or pressing OK rebuilds that string from the
' controls. Every check or selection change calls touchTempo, which shows the schedule as an
' Italian sentence in txtQuando. The list boxes must be filled by SetupData before parsing can
' select anything, so the Load handler fills them first and then parses _Tempo again.
Option Explicit On
Public Class frmCron
    ''' <summary>
    ''' Raised by btnOK with the rebuilt tab-separated schedule string.
    ''' </summary>
    Event Done(ByVal stringaTempo As String)
    ''' <summary>
    ''' Five asterisks, each followed by a tab; used as the "always" schedule when _Tempo is Nothing
    ''' or does not split into five fields.
    ''' </summary>
    Private Const AllTIME As String = "*" & vbTab & "*" & vbTab & "*" & vbTab & "*" & vbTab & "*" & vbTab

    ''' <summary>
    ''' A weekday's position here is its number in the schedule string, so lunedì is 0 and domenica
    ''' is 6.
    ''' </summary>
    Public giorni() As String = {"lunedì", "martedì", "mercoledì", "giovedì", "venerdì", "sabato", "domenica"}
    ''' <summary>
    ''' The empty first entry makes a month's index equal its number (gennaio 1, dicembre 12);
    ''' SetupData skips it.
    ''' </summary>
    Public mesi() As String = {"", "gennaio", "febbraio", "marzo", "aprile", "maggio", "giugno", "luglio", "agosto", "settembre", "ottobre", "novembre", "dicembre"}

    Private _Tempo As String = ""

    ''' <summary>
    ''' The getter rebuilds _Tempo from the controls, so it returns the current UI state rather than
    ''' the last value assigned.
    ''' </summary>
    Public Property Tempo As String
        Get
            buildStringaCron()
            Return _Tempo
        End Get
        Set(value As String)
            _Tempo = value
            parseStringaCron()
            touchTempo()
        End Set
    End Property

    ''' <summary>
    ''' Items are zero-padded strings ("05"); touchTempo, buildStringaCron and ImpostaLB parse them
    ''' back to integers.
    ''' </summary>
    Private Sub SetupData()
        Dim i As Integer
        With lstMinuti
            .Items.Clear()
            For i = 0 To 59
                .Items.Add(String.Format("{0:00}", i))
            Next
        End With

        With lstOre
            .Items.Clear()
            For i = 0 To 23
                .Items.Add(String.Format("{0:00}", i))
            Next
        End With

        With lstGM
            .Items.Clear()
            For i = 1 To 31
                .Items.Add(String.Format("{0:00}", i))
            Next
        End With

        With lstGS
            .Items.Clear()
            For i = 0 To giorni.Length - 1
                .Items.Add(giorni(i))
            Next
        End With

        With lstMese
            .Items.Clear()
            For i = 1 To mesi.Length - 1
                .Items.Add(mesi(i))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Parsing is repeated here because a Tempo set before Load found empty list boxes and could
    ''' not select any values.
    ''' </summary>
    Private Sub frmCron_Load(sender As Object, e As EventArgs) Handles Me.Load
        SetupData()
        parseStringaCron()
        touchTempo()
    End Sub

    Private Sub chkMin_CheckedChanged(sender As Object, e As EventArgs) Handles chkMin.CheckedChanged
        ' Checking a box disables its list, and the list's selection is then ignored by both
        ' touchTempo and buildStringaCron.
        lstMinuti.Enabled = Not chkMin.Checked
        touchTempo()
    End Sub

    Private Sub chkOre_CheckedChanged(sender As Object, e As EventArgs) Handles chkOre.CheckedChanged
        lstOre.Enabled = Not chkOre.Checked
        touchTempo()
    End Sub

    Private Sub chkMese_CheckedChanged(sender As Object, e As EventArgs) Handles chkMese.CheckedChanged
        lstMese.Enabled = Not chkMese.Checked
        touchTempo()
    End Sub

    Private Sub chkGS_CheckedChanged(sender As Object, e As EventArgs) Handles chkGS.CheckedChanged
        lstGS.Enabled = Not chkGS.Checked
        touchTempo()
    End Sub

    Private Sub chkGiorno_CheckedChanged(sender As Object, e As EventArgs) Handles chkGiorno.CheckedChanged
        lstGM.Enabled = Not chkGiorno.Checked
        touchTempo()
    End Sub


    Private Sub lstMese_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstMese.SelectedIndexChanged
        touchTempo()
    End Sub

    Private Sub lstGS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstGS.SelectedIndexChanged
        touchTempo()
    End Sub

    Private Sub lstGM_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstGM.SelectedIndexChanged
        touchTempo()
    End Sub

    Private Sub lstOre_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstOre.SelectedIndexChanged
        touchTempo()
    End Sub

    Private Sub lstMinuti_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstMinuti.SelectedIndexChanged
        touchTempo()
    End Sub

    ''' <summary>
    ''' For each field it lists the selected values, or appends an "ogni ..." phrase when the field
    ''' is checked or has no selection. With minutes 00 and 30 selected and nothing else chosen, it
    ''' gives "nei minuti:0,30,ogni ora,ogni giorno,ogni mese,ogni giorno".
    ''' </summary>
    Private Sub touchTempo()
        Dim sb As New System.Text.StringBuilder
        Dim o As Object
        Dim i As Integer
        txtQuando.Text = ""

        i = 0
        If lstMinuti.Enabled Then
            For Each o In lstMinuti.SelectedItems
                If i = 0 Then
                    sb.Append("nei minuti:")
                Else
                    sb.Append(",")
                End If
                ' Parsing drops the zero padding, so "05" is shown as 5.
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkMin.Checked Then
            sb.Append("ogni minuto")
        End If

        i = 0
        If lstOre.Enabled Then
            For Each o In lstOre.SelectedItems
                If i = 0 Then
                    sb.Append(",nelle ore:")
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkOre.Checked Then
            sb.Append(",ogni ora")
        End If

        i = 0
        If lstGM.Enabled Then
            For Each o In lstGM.SelectedItems
                If i = 0 Then
                    sb.Append(",nei giorni:")
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkGiorno.Checked Then
            sb.Append(",ogni giorno")
        End If

        i = 0
        If lstMese.Enabled Then
            For Each o In lstMese.SelectedItems
                If i = 0 Then
                    sb.Append(",nei mesi:")
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", o))
                i += 1
            Next
        End If
        If i = 0 Or chkMese.Checked Then
            sb.Append(",ogni mese")
        End If

        i = 0
        If lstGS.Enabled Then
            For Each o In lstGS.SelectedItems
                If i = 0 Then
                    ' Weekdays reuse the "nei giorni:" label that the day-of-month field also
                    ' uses, but show the day names.
                    sb.Append(",nei giorni:")
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", o))
                i += 1
            Next
        End If
        If i = 0 Or chkGS.Checked Then
            sb.Append(",ogni giorno")
        End If

        txtQuando.Text = sb.ToString

    End Sub

    ''' <summary>
    ''' The string is rebuilt first, so the event carries the current selections.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        buildStringaCron()
        RaiseEvent Done(_Tempo)
    End Sub

    ''' <summary>
    ''' Fields are written in the order minute, hour, day of month, month, weekday, separated by
    ''' tabs. An empty or checked field becomes "*". For example, minute 5, hours 2 and 14, and
    ''' nothing else selected gives "5", tab, "2,14", then three fields of tab and "*".
    ''' </summary>
    Private Sub buildStringaCron()
        Dim sb As New System.Text.StringBuilder
        Dim o As Object
        Dim i As Integer
        Dim ix As Integer

        i = 0
        If lstMinuti.Enabled Then
            For Each o In lstMinuti.SelectedItems
                ' The minute field has no leading tab. Each later field adds its own tab before
                ' its first value or its "*".
                If i > 0 Then
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkMin.Checked Then
            sb.Append("*")
        End If

        i = 0
        If lstOre.Enabled Then
            For Each o In lstOre.SelectedItems
                If i = 0 Then
                    sb.Append(vbTab)
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkOre.Checked Then
            sb.Append(vbTab & "*")
        End If

        i = 0
        If lstGM.Enabled Then
            For Each o In lstGM.SelectedItems
                If i = 0 Then
                    sb.Append(vbTab)
                Else
                    sb.Append(",")
                End If
                sb.Append(String.Format("{0}", Integer.Parse(CStr(o))))
                i += 1
            Next
        End If
        If i = 0 Or chkGiorno.Checked Then
            sb.Append(vbTab & "*")
        End If

        i = 0
        If lstMese.Enabled Then
            For Each o In lstMese.SelectedItems
                If i = 0 Then
                    sb.Append(vbTab)
                Else
                    sb.Append(",")
                End If
                ' The month name is turned back into its number through its position in mesi;
                ' marzo gives 3.
                ix = Array.IndexOf(mesi, o)
                If ix >= 0 Then sb.Append(String.Format("{0}", ix))
                i += 1
            Next
        End If
        If i = 0 Or chkMese.Checked Then
            sb.Append(vbTab & "*")
        End If

        i = 0
        If lstGS.Enabled Then
            For Each o In lstGS.SelectedItems
                If i = 0 Then
                    sb.Append(vbTab)
                Else
                    sb.Append(",")
                End If
                ' Weekday names map to positions in giorni, from 0 for lunedì to 6 for domenica.
                ix = Array.IndexOf(giorni, o)
                If ix >= 0 Then sb.Append(String.Format("{0}", ix))
                i += 1
            Next
        End If
        If i = 0 Or chkGS.Checked Then
            sb.Append(vbTab & "*")
        End If

        _Tempo = sb.ToString
    End Sub


    ''' <summary>
    ''' Reads _Tempo in the same field order that buildStringaCron writes. A "*" or empty field
    ''' checks that field's box, and any other field selects the listed values.
    ''' </summary>
    Private Sub parseStringaCron()
        If _Tempo Is Nothing Then
            _Tempo = AllTIME
        End If
        Dim stmp As String() = _Tempo.Split(vbTab)
        ' A string without exactly five tab-separated fields is replaced by AllTIME, and the
        ' controls are left unchanged.
        If stmp.Length <> 5 Then
            _Tempo = AllTIME
            Exit Sub
        End If
        For i As Integer = 0 To 4
            ' fmt chooses how ImpostaLB matches values: 1 for numbers, 2 for month numbers looked
            ' up in mesi, and 3 for weekday numbers looked up in giorni.
            Dim fmt As Integer
            Dim lb As ListBox
            Dim chk As CheckBox
            Select Case i
                Case 0
                    fmt = 1
                    lb = lstMinuti
                    chk = chkMin
                Case 1
                    fmt = 1
                    lb = lstOre
                    chk = chkOre
                Case 2
                    fmt = 1
                    lb = lstGM
                    chk = chkGiorno
                Case 3
                    fmt = 2
                    lb = lstMese
                    chk = chkMese
                Case Else
                    fmt = 3
                    lb = lstGS
                    chk = chkGS
            End Select
            If stmp(i) = "*" Or stmp(i).Length = 0 Then
                lb.SelectedItems.Clear()
                chk.Checked = True
            Else
                ' set: the values replace an earlier selection or "*"
                lb.SelectedItems.Clear()
                chk.Checked = False
                ImpostaLB(lb, stmp(i), fmt)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects, for each comma-separated value in ss, the first item that matches it. Selections
    ''' are added, so the caller clears the list beforehand.
    ''' </summary>
    Private Sub ImpostaLB(lb As ListBox, ss As String, fmt As Integer)
        Dim i As Integer
        Try
            Dim sar As String() = ss.Split(",")
            For Each s As String In sar
                For i = 0 To lb.Items.Count - 1
                    If fmt = 3 Then
                        If lb.Items(i).ToString.Trim.ToLower = giorni(Integer.Parse(s)) Then
                            lb.SelectedItems.Add(lb.Items(i))
                            Exit For
                        End If
                    ElseIf fmt = 2 Then
                        If lb.Items(i).ToString.Trim.ToLower = mesi(Integer.Parse(s)) Then
                            lb.SelectedItems.Add(lb.Items(i))
                            Exit For
                        End If
                    ElseIf fmt = 1 Then
                        ' Both sides are compared as integers, so "5" matches the item "05".
                        If Integer.Parse(CStr(lb.Items(i))) = Integer.Parse(s) Then
                            lb.SelectedItems.Add(lb.Items(i))
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
