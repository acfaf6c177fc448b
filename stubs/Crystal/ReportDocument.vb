' Stands in for Crystal Reports (report engine and shared types), written from this project's
' callers. A report is a plain-text template: lines "Parameter: NAME" declare parameter fields,
' lines "Table: NAME" declare tables, and every other line is report text with {?NAME}
' placeholders.

Imports System.IO

Namespace CrystalDecisions.Shared

  Public Class ConnectionInfo
    ''' <summary>Server host, or the DSN name for an ODBC report.</summary>
    Public Property ServerName As String = ""
    Public Property DatabaseName As String = ""
    Public Property UserID As String = ""
    Public Property Password As String = ""
  End Class

  Public Class TableLogOnInfo
    Public Property ConnectionInfo As New ConnectionInfo
  End Class

  Public Class TableLogOnInfos
    Inherits List(Of TableLogOnInfo)
  End Class

  Public Class ParameterDiscreteValue
    Public Property Value As Object
  End Class

  Public Class ParameterField
    Public Property Name As String = ""
    Public ReadOnly Property CurrentValues As New List(Of ParameterDiscreteValue)
  End Class

  Public Class ParameterFields
    Inherits List(Of ParameterField)
  End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

  Public Class Table
    Public Property Name As String = ""
    Private mLogOn As New CrystalDecisions.Shared.TableLogOnInfo

    ''' <summary>A copy of the applied logon; changes count only once passed to ApplyLogOnInfo.</summary>
    Public ReadOnly Property LogOnInfo As CrystalDecisions.Shared.TableLogOnInfo
      Get
        Return New CrystalDecisions.Shared.TableLogOnInfo With {.ConnectionInfo = mLogOn.ConnectionInfo}
      End Get
    End Property

    Public Sub ApplyLogOnInfo(logOnInfo As CrystalDecisions.Shared.TableLogOnInfo)
      mLogOn = logOnInfo
    End Sub
  End Class

  Public Class Tables
    Inherits List(Of Table)
  End Class

  Public Class Database
    Public ReadOnly Property Tables As New Tables
  End Class

  Public Class ReportDocument

    Public ReadOnly Property Database As New Database
    Public ReadOnly Property ParameterFields As New CrystalDecisions.Shared.ParameterFields

    ''' <summary>The report's text lines, placeholders not yet filled.</summary>
    Friend ReadOnly Property TextLines As New List(Of String)

    Public Sub Load(filename As String)
      Database.Tables.Clear()
      ParameterFields.Clear()
      TextLines.Clear()
      For Each sLine As String In File.ReadAllLines(filename)
        If sLine.StartsWith("Parameter:") Then
          ParameterFields.Add(New CrystalDecisions.Shared.ParameterField With {.Name = sLine.Substring(10).Trim})
        ElseIf sLine.StartsWith("Table:") Then
          Database.Tables.Add(New Table With {.Name = sLine.Substring(6).Trim})
        Else
          TextLines.Add(sLine)
        End If
      Next
    End Sub

    ''' <summary>The report text with each {?NAME} filled from values (names matched without regard to
    ''' case; a field with no value keeps its placeholder), then each table's applied logon.</summary>
    Friend Function Render(values As CrystalDecisions.Shared.ParameterFields) As String
      Dim sText As String = String.Join(vbCrLf, TextLines)
      If values IsNot Nothing Then
        For Each fld As CrystalDecisions.Shared.ParameterField In values
          If fld.CurrentValues.Count > 0 Then
            sText = Replace(sText, "{?" & fld.Name & "}", String.Join(", ", fld.CurrentValues.Select(Function(v) Convert.ToString(v.Value))), 1, -1, CompareMethod.Text)
          End If
        Next
      End If
      If Database.Tables.Count > 0 Then sText &= vbCrLf
      For Each tbl As Table In Database.Tables
        Dim ci As CrystalDecisions.Shared.ConnectionInfo = tbl.LogOnInfo.ConnectionInfo
        sText &= vbCrLf & "Table " & tbl.Name & ": server " & ci.ServerName & ", database " & ci.DatabaseName & ", user " & ci.UserID
      Next
      Return sText
    End Function

  End Class

End Namespace
