' RepPdv.exe stand-in: the report generator that SiePdvWeb starts is the maker's, outside code.
' Called as RepPdv <code> <branch> [<mImpSvr>] <SQL server>, it writes <code>_<name>.pdf, a
' one-page PDF that names the report, the branch and the SQL server, into
' \SierraDocs\Pdv\Pdf\Reps\ on the drive of its working directory, where the page reads it.
Module Program
    ReadOnly Names As New Dictionary(Of String, String) From {{"11", "AltoMovPluPorCantidad"}, {"16", "CortesiasDescuentos"}, {"17", "Cancelaciones"}, {"27", "VentasDelDia"}, {"30", "EstadisticaDeVentas"}}

    Sub Main(args As String())
        Dim name = Names(args(0))
        Pdf.Write(Mid(CurDir(), 1, 2) & "\SierraDocs\Pdv\Pdf\Reps\" & args(0) & "_" & name & ".pdf",
                  "Reporte " & args(0) & " " & name, "Sucursal: " & args(1), "Servidor SQL: " & args(args.Length - 1),
                  "Generado el " & Now.ToString("dd-MM-yyyy HH:mm:ss"))
    End Sub
End Module
