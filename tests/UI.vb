<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's forms on a UI thread of their own and answers the dialogs they open, in order.
Public Module UI
    Public Const Trial As String = "cmdTrial"

    ''' <summary>Runs body; each modal dialog that opens gets the next answer. Returns "title|message" of each dialog.</summary>
    Public Function Run(ByVal body As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim err As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Dim known As New HashSet(Of Form)
                Dim timer As New Timer With {.Interval = 200}
                AddHandler timer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If f.Modal AndAlso f.Visible AndAlso known.Add(f) Then
                                Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                seen.Add(f.Text + "|" + If(fld Is Nothing, "", CStr(fld.GetValue(f))))
                                Dim answer As Action(Of Form) = If(seen.Count <= answers.Length, answers(seen.Count - 1), Sub(x) x.Close())
                                f.BeginInvoke(Sub() answer(f))
                            End If
                        Next
                    End Sub
                timer.Start()
                Try
                    body()
                Catch ex As Exception
                    err = ex
                End Try
                timer.Dispose()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    f.Dispose()
                Next
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000), "the UI thread did not finish: " + String.Join(" / ", seen))
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
        Return seen
    End Function

    Public Function Find(Of T As Control)(ByVal f As Form, ByVal strName As String) As T
        Return CType(f.Controls.Find(strName, True)(0), T)
    End Function

    ''' <summary>An answer that sets the named text boxes of the dialog, then clicks the named button.</summary>
    Public Function Fill(ByVal strButton As String, ByVal ParamArray nameValues() As String) As Action(Of Form)
        Return Sub(f)
                   For i As Integer = 0 To nameValues.Length - 1 Step 2
                       Find(Of TextBox)(f, nameValues(i)).Text = nameValues(i + 1)
                   Next
                   Find(Of Button)(f, strButton).PerformClick()
               End Sub
    End Function

    Public ReadOnly OK As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK

    ''' <summary>Forgets the program's saved settings: the next start is a first start.</summary>
    Public Sub Reset()
        Try
            DeleteSetting(strAppName)
        Catch ex As ArgumentException
            'nothing saved yet
        End Try
        NpgsqlDataRdr = Nothing
    End Sub

    Public Sub SaveConnection(ByVal strPort As String)
        Reset()
        For Each kv In {({"IPAddress", "127.0.0.1"}), ({"Port", strPort}), ({"DBName", "orca"}), ({"User", "orca"}), ({"Password", "orca"})}
            SaveSetting(strAppName, "ORCA", kv(0), kv(1))
        Next
    End Sub

    ''' <summary>Starts the main window as the program does, going on in trial, and runs body on it.</summary>
    Public Function StartMain(ByVal body As Action(Of frmMain), ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Return Run(Sub()
                       Dim f As New frmMain
                       f.Show()
                       body(f)
                   End Sub, {Fill(Trial)}.Concat(answers).ToArray())
    End Function
End Module
