Imports System.Diagnostics
Imports System.Drawing.Printing
Imports spg

''' <summary>Print, Print Preview and Page Setup, on the stand-in printer (CUPS with cups-pdf).</summary>
Public Class PrintingTests
    ''' <summary>
    ''' Folder where the printed PDFs are looked for, under the HOME directory.
    ''' </summary>
    Private Shared ReadOnly PdfFolder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    ''' <summary>Prints with the Print dialog answered OK, and waits for the PDF that cups-pdf writes.</summary>
    Private Shared Function PrintedPdf(ByVal sp As frmStoredProc) As String
        ' Files already present are noted, so a PDF left by an earlier print is never taken for
        ' this one; the list is empty if the folder does not exist yet.
        Dim before = If(IO.Directory.Exists(PdfFolder), IO.Directory.GetFiles(PdfFolder), {})
        Answer(Function(f) f.Text = "Print", Sub(dialog) Press(dialog, "OK"))
        sp.pbPrint.PerformClick()
        ' The folder is polled up to 300 times, 100 ms apart, which is about 30 seconds, before
        ' the TimeoutException.
        For wait = 1 To 300
            Dim made = If(IO.Directory.Exists(PdfFolder), IO.Directory.GetFiles(PdfFolder, "*.pdf").Except(before).FirstOrDefault(), Nothing)
            ' A new file counts only once pdfinfo reports its page count, so a PDF still being
            ' written is not returned.
            If made IsNot Nothing AndAlso Pdf(made, "pdfinfo").Contains("Pages:") Then Return made
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("no PDF in " & PdfFolder)
    End Function

    Private Shared Function Pdf(ByVal path As String, ByVal tool As String) As String
        ' The path is quoted to allow spaces. For pdftotext the extra argument "-" sends the text
        ' to standard output.
        Dim start As New ProcessStartInfo(tool, """" & path & """" & If(tool = "pdftotext", " -", "")) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using run = Process.Start(start)
            ' Standard output is read to its end before waiting, so a full pipe cannot stall the
            ' tool.
            Dim output = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Return output
        End Using
    End Function

    <Fact>
    Sub PrintWritesTheScriptAsAPdfOfMoreThanOnePage()
        Using sp = StoredProc("Wide")
            Generated(sp, sp.rbUpdate)
            Dim made = PrintedPdf(sp)
            ' The page count comes from pdfinfo's "Pages:" line; the Wide table's update script is
            ' expected to need more than one page.
            Assert.True(CInt(Text.RegularExpressions.Regex.Match(Pdf(made, "pdfinfo"), "Pages:\s+(\d+)").Groups(1).Value) > 1)
            Dim printed = Pdf(made, "pdftotext")
            Assert.Contains("p_UpdateWide", printed)
            Assert.Contains("SET ANSI_NULLS OFF", printed)
        End Using
    End Sub

    <Fact>
    Sub PreviewRendersThePagesAndASecondPreviewStartsAtTheTop()
        Using sp = StoredProc("Wide")
            Generated(sp, sp.rbUpdate)
            Dim firstPages = Preview(sp)
            Dim secondPages = Preview(sp)
            Assert.True(firstPages.Length > 1)
            ' Equal page images show that the second preview starts again from the top of the
            ' script.
            Assert.Equal(firstPages, secondPages)
        End Using
    End Sub

    ''' <summary>The pages that the preview window shows, each as PNG bytes in Base64.</summary>
    Private Shared Function Preview(ByVal sp As frmStoredProc) As String()
        Dim pages As String() = Nothing
        ' The dialog is taken only once its preview control holds rendered pages, so the reply
        ' never reads an empty preview.
        Answer(Function(f) TypeOf f Is PrintPreviewDialog AndAlso Rendered(CType(f, PrintPreviewDialog))?.Length > 0,
               Sub(dialog)
                   pages = Rendered(CType(dialog, PrintPreviewDialog)).Select(
                       Function(p)
                           Using png As New IO.MemoryStream()
                               ' Each page image is encoded as PNG, then Base64, so that pages can
                               ' be compared as strings.
                               p.Image.Save(png, Drawing.Imaging.ImageFormat.Png)
                               Return Convert.ToBase64String(png.ToArray())
                           End Using
                       End Function).ToArray()
                   dialog.Close()
               End Sub)
        sp.pbPrintPreview.PerformClick()
        Return pages
    End Function

    Private Shared Function Rendered(ByVal dialog As PrintPreviewDialog) As PreviewPageInfo()
        ' Reflection reads the non-public page_infos field of the preview control, which holds the
        ' rendered pages.
        Return CType(GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(dialog.PrintPreviewControl), PreviewPageInfo())
    End Function

    <Fact>
    Sub PageSetupLandscapeIsUsedByTheNextPrint()
        Using sp = StoredProc("Customers")
            Generated(sp, sp.rbInsert)
            Answer(Function(f) f.Text = "Page Setup",
                   Sub(dialog)
                       ' The Landscape option is found by its text with the access-key ampersand
                       ' removed.
                       Descendants(dialog).OfType(Of RadioButton)().First(Function(r) r.Text.Replace("&", "") = "Landscape").Checked = True
                       Press(dialog, "OK")
                   End Sub)
            sp.pbPageSetup.PerformClick()
            Dim size = Text.RegularExpressions.Regex.Match(Pdf(PrintedPdf(sp), "pdfinfo"), "Page size:\s+([\d.]+) x ([\d.]+)")
            ' pdfinfo gives the page size as width x height, so a width greater than the height
            ' means landscape.
            Assert.True(CDbl(size.Groups(1).Value) > CDbl(size.Groups(2).Value), size.Value)
        End Using
    End Sub
End Class
