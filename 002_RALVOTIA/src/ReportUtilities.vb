' Shared reporting helpers that show modal message boxes, open a file through the shell, and
' compute the bearing and distance between two north/east points.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Friend Class ReportUtilities
    Public Shared Sub ACADMsgBox(ByVal msg As String, Optional ByVal title As String = Nothing)
        MsgBox(msg, MsgBoxStyle.ApplicationModal, title)
    End Sub

    Public Shared Sub OpenFileByDefaultBrowser(fileName As String)
        Try
            Dim instanceLauncher As New Process
            instanceLauncher.StartInfo = New ProcessStartInfo(fileName)
            ' Shell execution lets the operating system choose the application associated with the
            ' file. Any failure is reported in a message box instead of being rethrown.
            instanceLauncher.StartInfo.UseShellExecute = True
            instanceLauncher.Start()
        Catch ex As Exception
            MsgBox("Unable to open [" & fileName & "] !! It may be available to open manually")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the bearing from start to end in radians, measured clockwise from north and in the
    ''' range [0, 2π). Coincident points give 0. For example, north +1 and east -1 gives 3π/2 + π/4
    ''' = 7π/4 (315°).
    ''' </summary>
    Public Shared Function CalcDirRad(ByVal sNorth As Double, ByVal sEast As Double, ByVal eNorth As Double, ByVal eEast As Double) As Double
        Dim a, b, x, t As Double

        x = eNorth - sNorth
        t = eEast - sEast

        If (t = 0) And (x = 0) Then
            a = 0.0#
        ElseIf x = 0 Then
            If t > 0 Then
                a = Math.PI / 2.0#
            Else
                a = 3.0# * Math.PI / 2.0#
            End If
        ElseIf t = 0 Then
            If x > 0 Then
                a = 0.0#
            Else
                a = Math.PI
            End If
        Else
            ' b is the angle measured from the east axis. Each quadrant branch converts it to a
            ' clockwise bearing from north.
            b = Math.Atan2(Math.Abs(x), Math.Abs(t))
            If (x > 0) And (t < 0) Then
                a = 3.0# * Math.PI / 2.0# + b
            ElseIf (x < 0) And (t < 0) Then
                a = 3.0# * Math.PI / 2.0# - b
            ElseIf (x < 0) And (t > 0) Then
                a = Math.PI / 2.0# + b
            Else
                a = Math.PI / 2.0# - b
            End If
        End If
        CalcDirRad = a
    End Function

    Public Shared Function CalcDist(ByVal sNorth As Double, ByVal sEast As Double, ByVal eNorth As Double, ByVal eEast As Double) As Double
        Dim dist As Double

        ' This is the Euclidean distance, so swapping the two points gives the same result; for
        ' example, offsets of 3 and 4 give 5.
        dist = Math.Pow((Math.Pow(Math.Abs(sEast - eEast), 2) + Math.Pow(Math.Abs(sNorth - eNorth), 2)), 0.5)
        CalcDist = dist
    End Function
End Class
