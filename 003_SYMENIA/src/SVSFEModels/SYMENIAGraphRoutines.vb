' Holds three shared ArrayLists for the graph routines and fills them through a shared
' constructor, which the runtime runs once before the class is first used.
Imports CytaDexRedux.CytaDex
Imports SYMENIA.SVSFEModels.SVSCARSharedRoutines
Imports SYMENIA.SVSFEModels.SVSFEModels


Imports System.Runtime.InteropServices.ComTypes
Imports ExcelDataReader.ExcelReaderFactory
Imports System.Data.SqlClient
Imports NLog
Imports ExcelDataReader
Imports Microsoft.SqlServer
Imports CytaDexRedux

Namespace SVSFEModels
    ''' <summary>
    ''' Contains code for Graph object interaction
    ''' </summary>
    Partial Public Class SYMENIAGraphRoutines

        ''' <summary>
        ''' Field initializers run before the shared constructor body, so these lists already exist
        ''' when the Add_ routines are called.
        ''' </summary>
        Private Shared _aa_Graph_list As New ArrayList
        Private Shared _aa_Graph_points_list As New ArrayList
        Private Shared _aa_Graph_Series_list As New ArrayList

        Shared Sub New()
            Add_aa_Graph_list()
            Add_aa_Graph_Points_list()
            Add_aa_Graph_Series_list()
        End Sub

    End Class
End Namespace
