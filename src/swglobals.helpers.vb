Imports System.Data.SqlClient
Imports System.IO
Imports Melralin.Solutions.swdbhelper

Partial Public Class swglobals

    ' "neck, shoulder, back" becomes "neck, shoulder and back"; text without a comma stays as it is.
    Public Shared Function ReplaceLastCommaWithAnd(ByVal Text As String) As String
        ' LastIndexOf picks only the final comma, so earlier commas stay: "a, b, c" has its last
        ' comma at index 4 and becomes "a, b" & " and" & " c", giving "a, b and c".
        Dim lastComma As Integer = Text.LastIndexOf(","c)
        If lastComma < 0 Then Return Text
        ' The tail starts right after the comma, so whatever followed it, usually a space, is kept
        ' after "and".
        Return Text.Substring(0, lastComma) & " and" & Text.Substring(lastComma + 1)
    End Function

    ' Appends the message, with the time, to ErrorLog.txt in the application directory.
    Public Shared Sub LogErrorToFile(ByVal Message As String)
        ' When gApplicationDirectory is Nothing, the path is just "ErrorLog.txt", resolved against
        ' the current working directory; AppendAllText creates the file if it is missing.
        File.AppendAllText(Path.Combine(If(gApplicationDirectory, ""), "ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Message & Environment.NewLine)
    End Sub

    ' Writes one audit row for the current employee when auditing is on.
    Public Shared Sub AuditInsert(ByVal ScreenId As Integer, ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal VisitId As Integer, ByVal Action As String, ByVal Description As String, ByVal TableName As String, ByVal ColumnName As String, ByVal ActionType As String)
        ' Leaving here before the insert means GetKey is never called, so no audit key is taken
        ' while auditing is off.
        If Not gEnableAuditing Then Exit Sub
        ' Every value goes in as a parameter, and create_dt is computed by the database from
        ' gTimeOffset rather than from this machine's clock.
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text,
            "insert into audit (audit_id, employee_id, screen_id, patient_id, case_id, visit_id, action, description, table_name, column_name, action_type, create_dt) " &
            "values (@audit_id, @employee_id, @screen_id, @patient_id, @case_id, @visit_id, @action, @description, @table_name, @column_name, @action_type, dbo.offsetdate(@offset))",
            New SqlParameter("@audit_id", GetKey("audit", "audit_id")),
            New SqlParameter("@employee_id", gnEmployeeId),
            New SqlParameter("@screen_id", ScreenId),
            New SqlParameter("@patient_id", PatientId),
            New SqlParameter("@case_id", CaseId),
            New SqlParameter("@visit_id", VisitId),
            New SqlParameter("@action", Action),
            New SqlParameter("@description", Description),
            New SqlParameter("@table_name", TableName),
            New SqlParameter("@column_name", ColumnName),
            New SqlParameter("@action_type", ActionType),
            New SqlParameter("@offset", gTimeOffset))
    End Sub

End Class
