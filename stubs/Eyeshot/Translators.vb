' Stand-in for the devDept Eyeshot CAD control (which can't be had here): the DWG translators. They are
' handed to Model.StartWork/DoWork, which can't read or write DWG here, so no file is read or written
' and a finished read hands the model no entities.

Namespace devDept.Eyeshot.Translators

    Public Class ReadAutodesk
        ''' <summary>What the read found: nothing, as DWG can't be read here.</summary>
        Public ReadOnly Property Entities As New List(Of devDept.Eyeshot.Entities.Entity)

        Public Sub New(fileName As String, options As Object, option1 As Boolean, option2 As Boolean)
        End Sub

        ''' <summary>Hands a finished read's entities to the model.</summary>
        Public Sub AddToScene(model As Model)
            model.Entities.AddRange(Entities)
        End Sub
    End Class

    Public Class WriteAutodeskParams
        Public Property Version As WriteAutodesk.versionType

        Public Sub New(model As Model)
        End Sub
    End Class

    Public Class WriteAutodesk
        Public Enum versionType
            ACAD2010
            ACAD2018
        End Enum

        ''' <summary>Messages from the write; empty when it went well.</summary>
        Public Property Log As String = ""

        Public Sub New(params As WriteAutodeskParams, fileName As String)
        End Sub
    End Class

    ''' <summary>Writes into a copy of a template drawing.</summary>
    Public Class AppendAutodesk
        Inherits WriteAutodesk

        Public Sub New(params As WriteAutodeskParams, templateFileName As String, fileName As String)
            MyBase.New(params, fileName)
        End Sub
    End Class

End Namespace
