Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper.dbHelper
Imports System.IO
Imports melralin.solutions.Logger
Imports melralin.solutions.swerror
Imports System.Windows.Forms
Imports C1.Win.C1Command
Imports melralin.solutions.progressNotes
Imports System.Drawing.Printing

Imports System.Text
Imports sharplibrary

Partial Public Class swglobals

    Shared Function EncryptionAESFile(Data As String, EncryptionMode As Integer, Password As String, Algorithm As String, CipherMode As String, Encoding As String, PaddingScheme As Integer, KeyLength As Integer, IVValue As String, FileName As String) As String

        Dim crypt As New Chilkat.Crypt2
        Dim outData(-1) As Byte
        Dim encodedOutput As String
        encodedOutput = ""

        crypt.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        crypt.CryptAlgorithm = Algorithm

        crypt.CipherMode = CipherMode
        crypt.EncodingMode = Encoding
        crypt.KeyLength = KeyLength
        crypt.PaddingScheme = PaddingScheme

        ' The comparison is case-sensitive, so a CipherMode such as "ECB" takes the
        ' password-derived key branch below.
        If CipherMode = "ecb" Then
            ' In this branch the password is decoded as an encoded key, and Data is taken or
            ' returned as encoded text. FileName is not touched.
            crypt.SetEncodedKey(Password, Encoding)
            If EncryptionMode = 1 Then
                encodedOutput = crypt.EncryptStringENC(Data)
            ElseIf EncryptionMode = 2 Then
                encodedOutput = crypt.DecryptStringENC(Data)
            End If
        Else
            ' The key is derived from the password text, not decoded as in the branch above.
            ' Decryption must be given the same password, algorithm and key length.
            crypt.SecretKey = crypt.GenerateSecretKey(Password)
            Dim iv(16) As Byte
            crypt.IV = iv
            crypt.PaddingScheme = PaddingScheme

            If EncryptionMode = 1 Then
                outData = crypt.EncryptString(Data)
                ' In mode 1 this branch returns an empty string. The raw cipher bytes exist only
                ' in FileName, which is overwritten.
                crypt.WriteFile(FileName, outData)
            ElseIf EncryptionMode = 2 Then
                ' Mode 2 ignores Data and decrypts whatever bytes FileName holds.
                outData = crypt.ReadFile(FileName)
                encodedOutput = crypt.DecryptString(outData)
            End If
        End If


        ' An EncryptionMode other than 1 or 2 does nothing and returns an empty string.
        Return encodedOutput

    End Function

    ''' <summary>
    ''' Processes a whole file in place with fixed settings and renames it. Mode 1 encrypts the
    ''' file's text over the same path and appends ".e" to the extension. Mode 2 decrypts the file,
    ''' writes the plain text back and strips the last two extension characters. OutputFileName
    ''' receives the new full path. Mode 2 returns the decrypted text, mode 1 returns "".
    ''' </summary>
    Public Shared Function EncryptionAESFile(FileName As String, ByRef OutputFileName As String, EncryptionMode As Integer) As String
        Dim crypt As New Chilkat.Crypt2
        Dim line, txt, txt2, targetPath As String


        Dim password As String = "YOUR_FILE_PASSWORD"
        Dim outData(-1) As Byte
        Dim encodedOutput As String
        encodedOutput = ""

        '  Set the cipher properties for AES-CBC.
        Dim algorithm As String = "aes"
        Dim cipherMode As String = "cbc"
        Dim encoding As String = "hex"

        Dim paddingScheme As Integer = 0
        Dim keyLength As Integer = 128
        Dim ivValue = "1"
        Dim successfulChange As Boolean = False



        Dim reader As StreamReader
        ' Initialize an instance of StreamReader.
        reader = File.OpenText(FileName)
        ' Open the file using StreamReader.
        txt = reader.ReadToEnd()
        ' The reader is closed before the same path is written or renamed below.
        reader.Close()
        crypt.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        crypt.CryptAlgorithm = algorithm

        crypt.CipherMode = cipherMode
        crypt.EncodingMode = encoding
        crypt.KeyLength = keyLength
        crypt.PaddingScheme = paddingScheme
        If cipherMode = "ecb" Then
            crypt.SetEncodedKey(password, encoding)
            If EncryptionMode = 1 Then
                encodedOutput = crypt.EncryptStringENC(txt)
                successfulChange = True
            ElseIf EncryptionMode = 2 Then
                encodedOutput = crypt.DecryptStringENC(txt)
                successfulChange = True
            End If
        Else
            crypt.SecretKey = crypt.GenerateSecretKey(password)
            Dim iv(16) As Byte
            crypt.IV = iv
            crypt.PaddingScheme = paddingScheme

            If EncryptionMode = 1 Then
                outData = crypt.EncryptString(txt)
                ' The source file is replaced by the cipher bytes before the rename, so the
                ' original plain text no longer exists under any name.
                crypt.WriteFile(FileName, outData)
                successfulChange = True
            ElseIf EncryptionMode = 2 Then
                outData = crypt.ReadFile(FileName)
                encodedOutput = crypt.DecryptString(outData)


                Dim writer As StreamWriter
                ' Pass the file path and the file name to the StreamWriter constructor.

                writer = New StreamWriter(FileName)

                writer.Write(encodedOutput)
                writer.Close()

                successfulChange = True
            End If
        End If


        ' A mode other than 1 or 2 leaves the file name and OutputFileName unchanged.
        If successfulChange = True Then
            If EncryptionMode = 1 Then
                line = Path.GetExtension(FileName)
                ' Example: "C:\d\report.txt" has extension ".txt", which becomes ".txt.e", and the
                ' file is renamed to "report.txt.e".
                line = line + ".e"


                txt2 = Path.GetFileNameWithoutExtension(FileName)

                txt2 = txt2 & line
                targetPath = Path.Combine(Path.GetDirectoryName(FileName), txt2)
                ' RenameFile throws when the new name already exists, so an older file with that
                ' name is deleted first.
                If File.Exists(targetPath) Then
                    File.Delete(targetPath)
                End If
                ' RenameFile takes only the new name, not a path, which is why txt2 holds a bare
                ' file name.
                My.Computer.FileSystem.RenameFile(FileName, txt2)
                OutputFileName = Path.GetDirectoryName(FileName) & "\" & txt2
            ElseIf EncryptionMode = 2 Then
                line = Path.GetExtension(FileName)
                ' Example: "report.txt.e" has extension ".e", which is cut to "", and
                ' GetFileNameWithoutExtension already gives "report.txt". A file with no extension
                ' makes Substring throw.
                line = line.Substring(0, line.Length - 2)

                txt2 = Path.GetFileNameWithoutExtension(FileName)

                txt2 = txt2 & line
                targetPath = Path.Combine(Path.GetDirectoryName(FileName), txt2)
                If File.Exists(targetPath) Then
                    File.Delete(targetPath)
                End If
                My.Computer.FileSystem.RenameFile(FileName, txt2)
                OutputFileName = Path.GetDirectoryName(FileName) & "\" & txt2
            End If
        End If

        Return encodedOutput
    End Function


    ''' <summary>
    ''' Loads the active Decision rules assigned to gSecurityId and checks each one for the patient.
    ''' A rule that already has status rows is not run again. Its id is added once for each row not
    ''' marked dismissed. A rule with no status row has its SQL run. If that SQL returns a row, the
    ''' id is added and a status row is inserted, so later calls take the first path. Ids are
    ''' appended to the caller's list, which is never cleared, and the same list is returned.
    ''' </summary>
    Public Shared Function RunClinicalDecisions2(PatientId As Integer, ByRef ShowDecisionIds As ArrayList) As ArrayList
        Dim rs As SqlDataReader


        Dim sql As String
        Dim showIt As Boolean = False
        Dim sqlStatus As String
        Dim sqlFullOutput As String
        Dim ClinicalDecisionDataTable As ArrayList
        Dim ClinicalDecisionRuleIDDataTable As ArrayList
        Dim ClinicalDecisionSqlDataTable As ArrayList
        Dim startCounter As Integer

        ClinicalDecisionDataTable = New ArrayList
        ClinicalDecisionRuleIDDataTable = New ArrayList
        ClinicalDecisionSqlDataTable = New ArrayList

        showIt = False

        '###############################################################

        Dim showDiagnosis As Boolean = False

        sql = "SELECT a.decision_id, decision_sql from clinical_decisions a, clinical_decisions_assign b where a.status = 'Active' and rule_type='Decision' and decision_sql is not null "
        sql = sql & " and a.decision_id = b.decision_id and b.security_id = " & gSecurityId.ToString

        rs = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        While rs.Read = True
            'remember the objects
            ClinicalDecisionRuleIDDataTable.Add(intNullToEmpty(rs!decision_id).ToString)
            ' The id and SQL lists are parallel, so index startCounter refers to the same rule in
            ' both.
            ClinicalDecisionSqlDataTable.Add(sNullToEmpty(rs!decision_sql))
        End While
        ' SqlClient allows only one open reader per connection unless multiple active result sets
        ' are enabled. For that reason, every rule is read before the loop opens further readers.
        rs.Close()

        For startCounter = 0 To ClinicalDecisionRuleIDDataTable.Count - 1
            'get the status rows of this decision for the patient
            sqlStatus = "N"
            showIt = True
            sql = "SELECT dismissed from clinical_decisions_status where patient_id = " & PatientId.ToString & " and decision_id = " & ClinicalDecisionRuleIDDataTable(startCounter).ToString
            rs = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
            ' Any status row, dismissed or not, stops the rule's SQL from running. Two undismissed
            ' rows add the id twice.
            While rs.Read
                sqlStatus = sNullToEmpty(rs!dismissed)
                If sqlStatus <> "Y" Then
                    ShowDecisionIds.Add(ClinicalDecisionRuleIDDataTable(startCounter))
                End If
                showIt = False
            End While
            rs.Close()

            'run the decision sql if there is no status row yet and there is SQL.
            If showIt = True Then
                sqlFullOutput = ClinicalDecisionSqlDataTable(startCounter)

                If sqlFullOutput <> "" Then
                    'replace the XXXXXX value with the pid
                    showDiagnosis = False

                    ' Every "XXXXXX" is replaced. For patient 42, "where patient_id = XXXXXX"
                    ' becomes "where patient_id = 42".
                    sqlFullOutput = sqlFullOutput.Replace("XXXXXX", PatientId.ToString)
                    rs = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlFullOutput)
                    'should only be one row
                    Try
                        ' Only whether a first row exists matters. Its columns are never read.
                        If rs.Read = True Then
                            'show the decision
                            ShowDecisionIds.Add(ClinicalDecisionRuleIDDataTable(startCounter))
                            showDiagnosis = True
                        End If
                    Finally
                        rs.Close()
                    End Try
                    ' A status row is written only when the rule matched, so rules that did not
                    ' match are evaluated again on every call.
                    If showDiagnosis = True Then
                        'next add the record to the database table-
                        'so we dont show it again
                        sql = "insert into clinical_decisions_status (status_id, decision_id, patient_id, viewed, dismissed " & _
                              ") VALUES (" & GetKey("clinical_decisions_status", "status_id").ToString & "," & ClinicalDecisionRuleIDDataTable(startCounter).ToString & "," & PatientId.ToString & "," & "'N','N')"
                        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
                    End If


                End If
            End If
        Next

        Return ShowDecisionIds
    End Function
End Class
