''' <summary>
''' The unit database and pipe file shipped in ref\, and how frmRef matches units against them.
''' </summary>
Public Class UnitDatabaseTests
    Private Shared Function RefFile(ByVal name As String) As String
        Return IO.Path.Combine(JudgementTests.RefDir, name)
    End Function

    <Fact>
    Public Sub DatabaseLoadsItsNestedNodesAndAMissingFileGivesAnEmptyOne()
        Dim db As CXrDB = CXrDB.Load(RefFile("Test.xml"))
        Dim mdl As CXNode = db.root.Nodes.Find(Function(n) n.Type = enmItemType.TypeModule)
        Assert.NotNull(mdl.Nodes.Find(Function(n) n.Type = enmItemType.TypeCondesor).hxsim)
        Assert.Empty(CXrDB.Load(RefFile("missing.xml")).root.Nodes)
    End Sub

    <Fact>
    Public Sub PipeFileSurvivesASave()
        Dim conn As CXNode = CXNode.Load(RefFile("Connecting Pipe.xml"))
        conn("gas").Pipes(0).length = 35
        Dim path As String = IO.Path.GetTempFileName()
        conn.SaveXml(path)
        Dim back As CXNode = CXNode.Load(path)
        IO.File.Delete(path)
        Assert.Equal(conn.Type, back.Type)
        Assert.Equal(conn("liquid").Pipes(0).Name, back("liquid").Pipes(0).Name)
        Assert.Equal(35.0F, back("gas").Pipes(0).length)
        Assert.Equal(conn("gas").Pipes(0).refratio, back("gas").Pipes(0).refratio)
        Assert.Null(CXNode.Load(RefFile("fin.xml")))
    End Sub

    ''' <summary>
    ''' A new size takes its charge per metre, and OK writes the rows back to the pipe group.
    ''' </summary>
    <Fact>
    Public Sub PipeDialogWritesEditedRowsBack()
        Dim conn As CXNode = CXNode.Load(RefFile("Connecting Pipe.xml"))
        Dim dlg As New dlgPipe(conn)
        dlg.Show()
        Dim grid As DataGridView = CType(dlg.Controls.Find("grdPipe", True)(0), DataGridView)
        grid.Rows(1).Cells(1).Value = "1/2"""
        grid.Rows(1).Cells(2).Value = "15"
        grid.Rows.RemoveAt(3)
        CType(dlg.Controls.Find("btnOK", True)(0), Button).PerformClick()

        Assert.Equal(DialogResult.OK, dlg.DialogResult)
        Assert.Equal(15.0F, conn("liquid").Pipes(1).length)
        Assert.Equal(0.12F, conn("liquid").Pipes(1).refratio)
        Assert.Single(conn("gas").Pipes)
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' A model code in no family (25 after an FCU, 51) matches no database entry instead of taking
    ''' the FCU's family, so only the FCU's 0.24 kg counts.
    ''' </summary>
    <Fact>
    Public Sub UnitOutsideEveryFamilyMatchesNothing()
        DalriNor.opt = New clsOption
        Dim thread As Integer
        Dim f As frmRef = JudgementTests.Run(True, 35.3, thread)
        Dim Idu As New CIdUnit(2)
        Idu.ProjectCode = 25
        Idu.OptionCode = 6000
        f.dvmData.IdList.Add(Idu)
        f.GetParameter(Nothing)

        Assert.Equal(enmItemType.TypeIDGroup, Idu.Item.Type)
        Assert.Equal(0.0F, Idu.Item.SetRefCharge)
        Assert.Equal(7.827, f.dvmData.SetRefCharge.value, 3)
    End Sub
End Class
