' Keeps a six-month history of run counts in the settings' M1 to M6 keys. RecordProgramRunStats
' loads all six slots through m_PSettingsINI's properties, called by name. It then either adds a
' run to the newest slot or moves every slot one place older and starts a new one, and writes all
' six slots back. Because it parses the stored month, year and run texts as numbers, the
' [Activation] values must be in their decrypted form when it is called.
Partial Public Class clsActivation

    ''' <summary>
    ''' Counts this run in the month of LastActvDate: M1 is the newest month of the six kept, M6 the oldest.
    ''' </summary>
    Private Sub RecordProgramRunStats(ByVal LastActvDate As Date)
        ' Slots whose month or year is empty keep the default date, which is Nothing, and 0 runs.
        Dim Stats(5) As MonthStats
        Dim Month, Year As String

        For i As Integer = 0 To 5
            ' CallByName finds the M1Month to M6Runs properties by name at run time, so renaming
            ' one of them fails only when this runs and not when it compiles.
            Month = CallByName(m_PSettingsINI, "M" & (i + 1) & "Month", CallType.Get)
            Year = CallByName(m_PSettingsINI, "M" & (i + 1) & "Year", CallType.Get)
            ' A slot is loaded only when both its month and year are present; an empty or
            ' non-numeric Runs value reads as 0 through Val.
            If Month <> "" And Year <> "" Then
                Stats(i).StatsDate = New Date(CInt(Year), CInt(Month), 1)
                Stats(i).Runs = CInt(Val(CallByName(m_PSettingsINI, "M" & (i + 1) & "Runs", CallType.Get)))
            End If
        Next

        ' An empty M1 holds year 1 and never matches, so a first run always starts a new slot.
        If Stats(0).StatsDate.Year = LastActvDate.Year And Stats(0).StatsDate.Month = LastActvDate.Month Then
            Stats(0).Runs += 1
        Else
            ' Array.Copy handles the overlapping range: M1 to M5 move to M2 to M6, and the old M6
            ' is dropped.
            Array.Copy(Stats, 0, Stats, 1, 5)
            Stats(0).StatsDate = New Date(LastActvDate.Year, LastActvDate.Month, 1)
            Stats(0).Runs = 1
        End If

        For i As Integer = 0 To 5
            ' An unset slot, whose date is Nothing, is written as three empty values, never as
            ' year 1.
            Dim IsSet As Boolean = Stats(i).StatsDate <> Nothing
            CallByName(m_PSettingsINI, "M" & (i + 1) & "Month", CallType.Let, If(IsSet, CStr(Stats(i).StatsDate.Month), ""))
            CallByName(m_PSettingsINI, "M" & (i + 1) & "Year", CallType.Let, If(IsSet, CStr(Stats(i).StatsDate.Year), ""))
            CallByName(m_PSettingsINI, "M" & (i + 1) & "Runs", CallType.Let, If(IsSet, CStr(Stats(i).Runs), ""))
        Next
    End Sub
End Class
