''' <summary>
''' Exercises a separate example page, served on port 8082, through a Browser. A postback to
''' trvExplorer with a folder argument selects and expands that folder. A submit carrying grid and
''' tree fields is echoed in lblChanges, and the page is drawn again with the posted values.
''' </summary>
<Collection("Site")>
Public Class SELREVOTreeTests

    <Fact>
    Public Sub ExampleReportsPostedGridValuesTreeChecksAndSelection()
        Dim oBrowser As New Browser
        Dim sPage As String = oBrowser.Get("http://127.0.0.1:8082/Default.aspx")
        Assert.Contains(">Sales<", sPage)
        Assert.DoesNotContain("@txtbox@anna@0", sPage)

        ' Selecting a folder expands it and shows its rows in the grid.
        oBrowser.Post("__EVENTTARGET=trvExplorer", "__EVENTARGUMENT=sales%40sel")
        Assert.Contains("<span id=""lblChanges"">Selected sales<br></span>", oBrowser.Html)
        ' Grid field names join a prefix, the control kind, the row key and the column number with
        ' @.
        Assert.Contains("name=""__SELREVO__@txtbox@anna@0""  value=""Anna""", oBrowser.Html)
        Assert.Contains("href=""http://example.org/ben"" >Ben&#39;s page", oBrowser.Html)

        ' Submit: one text box, one check box and one combo changed, one tree item ticked.
        oBrowser.Post("__EVENTTARGET=trvExplorer", "__EVENTARGUMENT=",
                      "__SELREVO__@txtbox@anna@0=Anne", "__SELREVO__@chkbox@anna@1=TRUE", "__SELREVO__@cmbbox@anna@2=north",
                      "__SELREVO__@chkbox@ben@1=TRUE", "__SELREVO__@cmbbox@ben@2=north", "__I3HCHECK__@chkbox@mail@0=TRUE")
        ' Six fields are posted but only four changes are listed. Anna's check box and combo are
        ' missing, so only values that differ from the grid count, and the tree change is listed
        ' first.
        Assert.Contains("<span id=""lblChanges"">Tree mail = True<br>Grid anna column 0 = Anne<br>Grid ben column 1 = True<br>Grid ben column 2 = north<br></span>", oBrowser.Html)
        Assert.Contains("name=""__SELREVO__@txtbox@anna@0""  value=""Anne""", oBrowser.Html)
        Assert.Contains("name=""__SELREVO__@chkbox@ben@1""  type=""checkbox"" value=""TRUE"" checked", oBrowser.Html)
        Assert.Contains("name=""__I3HCHECK__@chkbox@mail@0""  type=""checkbox"" value=""TRUE"" checked", oBrowser.Html)

        ' Expanding another folder selects it and shows its rows instead.
        oBrowser.Post("__EVENTTARGET=trvExplorer", "__EVENTARGUMENT=support%40cae")
        Assert.Contains("Selected support", oBrowser.Html)
        Assert.Contains("name=""__SELREVO__@txtbox@cara@0""  value=""Cara""", oBrowser.Html)
        Assert.DoesNotContain("@txtbox@anna@0", oBrowser.Html)
    End Sub

End Class
