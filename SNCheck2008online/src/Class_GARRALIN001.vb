Imports System.Globalization

Namespace Global.Class_GARRALIN001Online
    ''' <summary>
    ''' Date helpers for the trial check: calendar dates to Julian day numbers and back.
    ''' </summary>
    Public Class Class_GARRALIN001
        ' Julian day number of 1 January of year 1 in the proleptic Gregorian calendar.
        Private Const JULIANDAYOFDATETIMEZERO As Long = 1721426

        ''' <summary>
        ''' Takes "today", "M/D/YYYY" (month, day and year between slashes) or "MMDDYYYY" and returns
        ''' the Julian day number of that date.
        ''' </summary>
        Public Function JulianDateMMDDYYYY(ByVal sDate As String) As Long
            Dim dDate As DateTime
            sDate = Strings.Trim(sDate)
            If LCase(sDate) = "today" Then
                dDate = DateTime.Today
            ElseIf InStr(sDate, "/") > 0 Then
                Dim sParts As String() = Split(sDate, "/")
                dDate = New DateTime(CInt(sParts(2)), CInt(sParts(0)), CInt(sParts(1)))
            Else
                dDate = New DateTime(CInt(Mid(sDate, 5, 4)), CInt(Mid(sDate, 1, 2)), CInt(Mid(sDate, 3, 2)))
            End If
            Return (dDate - DateTime.MinValue).Days + JULIANDAYOFDATETIMEZERO
        End Function

        ''' <summary>
        ''' Turns a Julian day number back into a calendar date: format 1 gives MM/DD/YYYY, any other
        ''' the month written out.
        ''' </summary>
        Public Function JulianToCal(ByVal lJulian As Long, ByVal nFormat As Short) As String
            Dim dDate As DateTime = DateTime.MinValue.AddDays(lJulian - JULIANDAYOFDATETIMEZERO)
            Return dDate.ToString(If(nFormat = 1, "MM/dd/yyyy", "MMMM d, yyyy"), CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
