' Stand-in for the FileGDB exporter and importer programs (FileGDBEXP.exe, FileGDBIMP.exe) that the
' TaltaZa MapFilGdb dialog unpacks from SupportExec.bin beside TaltaZa.dll and runs; written for the
' TaltaZa project. It is not a file geodatabase writer: the .gdb folder keeps the data set as the
' dialog hands it over (its XML schema and data, DataSet.xsd and DataSet.xml) and gives it back.
'   FileGDBEXP PREFIX FOLDER   reads PREFIX.xsd and PREFIX.xml, keeps the data set in FOLDER (made
'                              when missing, its earlier data set replaced)
'   FileGDBIMP FOLDER PREFIX   writes the data set kept in FOLDER to PREFIX.xsd and PREFIX.xml
' One program packed under both names: the name it runs under says which it is. Exit code 0 when
' done, 1 with a message on the error output when not.

Imports System.Data

Namespace FileGdb

    Module Program

        Private Const KepNam As String = "DataSet"

        Function Main(Args As String()) As Integer
            Dim PrgNam As String = Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToUpperInvariant
            If Args.Length <> 2 OrElse Not (PrgNam.EndsWith("EXP") OrElse PrgNam.EndsWith("IMP")) Then
                Console.Error.WriteLine("usage: FileGDBEXP PREFIX FOLDER | FileGDBIMP FOLDER PREFIX")
                Return 1
            End If
            Try
                If PrgNam.EndsWith("EXP") Then
                    ' * Export: the data set from the prefix files into the folder
                    Dim DatSet As DataSet = ReadSet(Args(0))
                    Directory.CreateDirectory(Args(1))
                    WriteSet(DatSet, Path.Combine(Args(1), KepNam))
                Else
                    ' * Import: the data set kept in the folder out to the prefix files
                    If Not File.Exists(Path.Combine(Args(0), KepNam & ".xsd")) Then
                        Console.Error.WriteLine("FileGDBIMP: no data set in " & Args(0))
                        Return 1
                    End If
                    WriteSet(ReadSet(Path.Combine(Args(0), KepNam)), Args(1))
                End If
            Catch ExcVal As Exception
                Console.Error.WriteLine(PrgNam & ": " & ExcVal.Message)
                Return 1
            End Try
            Return 0
        End Function

        ''' <summary>A data set from PREFIX.xsd (its tables and column types) and PREFIX.xml (its rows).</summary>
        Private Function ReadSet(PfxNam As String) As DataSet
            Dim DatSet As New DataSet
            DatSet.ReadXmlSchema(PfxNam & ".xsd")
            DatSet.ReadXml(PfxNam & ".xml")
            Return DatSet
        End Function

        Private Sub WriteSet(DatSet As DataSet, PfxNam As String)
            DatSet.WriteXmlSchema(PfxNam & ".xsd")
            DatSet.WriteXml(PfxNam & ".xml")
        End Sub

    End Module

End Namespace
