Option Explicit On

Imports System
Imports Autodesk.AECC.Interop.Pipe
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports acDoc = Autodesk.AutoCAD.ApplicationServices.Document
Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports aeCo = Autodesk.AECC.Interop.Land
Imports aeCp = Autodesk.AECC.Interop.Pipe

''' <summary>
''' One branch of the pipe network. Branch 1 is the main branch, and a branch counts as
''' main-connected when its chain of parents reaches branch 1.
''' </summary>
Public Class MDBranch

    Public _BranchNumber As Integer

    Public _NumPipes As Integer

    Public _Structures As List(Of AeccStructure)

    Public _ParentBranch As Integer

    ' True if this branch is directly or indirectly connected to branch #1
    ' and thus can be considered part of the Main Sewer
    Public _IsUltimatelyConnectedToMain As Boolean

    ' True  = Structure connects to sub-branch at the "end".
    ' False = Structure connects at the beginning, default == main branch.
    Public _SubBranchesEndingAtThisStructure As List(Of List(Of Integer))

    ' Store all DSI & DS node index as iterating through Entire MLSforPipes
    Public _DSIndices As List(Of Integer)
    Public _Indices As List(Of Integer)

    Public Sub New(ByVal branchNum As Integer, ByVal numPipes As Integer)
        _BranchNumber = branchNum
        _NumPipes = numPipes
        _Structures = New List(Of AeccStructure)
        ' Currently MD Data doesn't support storing branch connection data
        _SubBranchesEndingAtThisStructure = New List(Of List(Of Integer))
        ' MD Database doesn't store the parent branch of a sub-branch
        ' Initialize some other basic properties of this type of branch   
        If _BranchNumber = 1 Then
            ' Branch 1 is its own parent, so IsUltimateParentBranchMainOne returns True for it at
            ' once.
            _ParentBranch = 1
        Else
            ' -1 means the parent is unknown, and the parent search treats such a branch as not
            ' connected to main.
            _ParentBranch = -1
        End If
        _IsUltimatelyConnectedToMain = False

        _DSIndices = New List(Of Integer)
        _Indices = New List(Of Integer)
    End Sub


    ''' <summary>
    ''' The "/" is a floating division, so the pipe count becomes the fraction after the branch
    ''' number. "F" rounds it to numFormat's NumberDecimalDigits: with 2 digits, branch 3 and pipe
    ''' 12 give 3.012, shown as "3.01".
    ''' </summary>
    Shared Function PipeName(ByVal iBranch As Integer, ByVal iCount As Integer, ByVal numFormat As Globalization.NumberFormatInfo) As String
        Return (iBranch + iCount / 1000).ToString("F", numFormat)
    End Function

    Function IsUltimateParentBranchMainOne(ByRef listMDBs As List(Of MDBranch)) As Boolean
        ' Simple recursive parent finder function
        If _ParentBranch <= 0 Then
            ' Assume a -1 parent is not main branch
            Return False

        ElseIf _ParentBranch = 1 Then
            Return True

        Else
            Try
                ' The list must hold branch n at index n-1. Any exception from the lookup or the
                ' deeper calls ends in False.
                Return listMDBs(_ParentBranch - 1).IsUltimateParentBranchMainOne(listMDBs)
            Catch
                ' This means a problem with parent branch logic
                Return False
            End Try
        End If
    End Function

End Class
