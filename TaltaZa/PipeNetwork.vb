' Holds the data for the structures and pipes of a network drawn in a BricsCAD database, as two
' plain value records with no logic beyond their constructors. A pipe names the structure at each
' of its ends and also holds that structure's ObjectId, so it can be linked to a structure record
' by name or by drawing object.
Imports System.Math
Imports System.Data.SqlClient
Imports Teigha
Imports Teigha.Runtime
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices

''' <summary>
''' Class to store Structure data
''' </summary>
''' <remarks></remarks>
Friend Structure NetStructure
    Public StrOid As ObjectId
    Public StrNam As String
    Public StrDes As String
    Public StrAng As Double
    Public StrDia As Double
    Public StrLen As Double
    Public StrWid As Double
    Public StrMat As String
    Public StrThk As Double
    Public RimLoc As Point2d
    Public RimElv As Double
    Public SmpElv As Double
    Public InvInn As Double
    Public InvOut As Double
    Public TypNam As String
    ''' <summary>
    ''' Sets only the name and an empty description, so the other string fields stay Nothing and the
    ''' numeric fields stay zero until the caller assigns them.
    ''' </summary>
    Public Sub New(ByVal NewNam As String)
        StrNam = NewNam
        StrDes = ""
    End Sub
End Structure
''' <summary>
''' Class to store Pipe data
''' </summary>
''' <remarks></remarks>
Friend Structure NetPipe
    Public PipOid As ObjectId
    Public PipNam As String
    Public PipDes As String
    ''' <summary>
    ''' The start structure is kept both as a name and as an ObjectId, with no code here to keep the
    ''' two in step.
    ''' </summary>
    Public BegStr As String
    Public BegOid As ObjectId
    Public EndStr As String
    Public EndOid As ObjectId
    Public PipSiz As Double
    Public PipMat As String
    Public PipThk As Double
    Public BegPnt As Point2d
    Public BegElv As Double
    Public EndPnt As Point2d
    Public EndElv As Double
    Public TypNam As String
    ''' <summary>
    ''' Starts both end-structure names as empty strings rather than Nothing, while PipDes, PipMat
    ''' and TypNam are left as Nothing.
    ''' </summary>
    Public Sub New(ByVal NewNam As String)
        PipNam = NewNam
        BegStr = ""
        EndStr = ""
    End Sub
End Structure
