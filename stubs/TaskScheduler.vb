' Stand-in for the TaskScheduler library (Microsoft.Win32.TaskScheduler), which wraps Windows'
' Task Scheduler service and throws NotSupportedException under Mono. Only the members that
' ComprasPOST calls. Tasks are registered as JSON files under the local application data folder,
' so a later start lists them; nothing runs them: start "ComprasPOST.exe /post" by hand.
Imports System.Windows.Forms
Imports Newtonsoft.Json

Namespace Microsoft.Win32.TaskScheduler

    ''' <summary>
    ''' Unlike the real library, this stub never calls the Windows Task Scheduler service: every
    ''' folder is a directory of JSON files under the local application data folder, named after the
    ''' folder path.
    ''' </summary>
    Public Class TaskService
        Private Shared ReadOnly storePath As String =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler")

        Public Function GetFolder(ByVal folderName As String) As TaskFolder
            Return New TaskFolder(Path.Combine(storePath, folderName.Trim("\"c)))
        End Function

        Public ReadOnly Property RootFolder As TaskFolder
            Get
                Return GetFolder("\")
            End Get
        End Property

        Public Function NewTask() As TaskDefinition
            Return New TaskDefinition
        End Function

        ''' <summary>Shows the registered tasks of the root folder, with their triggers and actions.</summary>
        Public Sub StartSystemTaskSchedulerManager()
            Dim lista As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both}
            lista.Text = String.Join(vbCrLf, RootFolder.Tasks.Select(Function(t) t.Name & ": " &
                String.Join("; ", t.Definition.Triggers) & " -> " & String.Join("; ", t.Definition.Actions)))
            Dim manager As New Form With {.Text = "Programador de tareas", .Width = 700, .Height = 250}
            manager.Controls.Add(lista)
            manager.Show()
        End Sub
    End Class

    Public Class TaskFolder
        Private ReadOnly folderPath As String

        Public Sub New(ByVal folderPath As String)
            Me.folderPath = folderPath
        End Sub

        Public ReadOnly Property Tasks As IEnumerable(Of Task)
            Get
                If Not Directory.Exists(folderPath) Then Return New Task() {}
                Return Directory.GetFiles(folderPath, "*.json").Select(Function(f) New Task With {
                    .Name = Path.GetFileNameWithoutExtension(f),
                    .Definition = JsonConvert.DeserializeObject(Of TaskDefinition)(File.ReadAllText(f), jsonSettings)})
            End Get
        End Property

        ''' <summary>Registers the task, replacing one of the same name.</summary>
        Public Function RegisterTaskDefinition(ByVal path As String, ByVal definition As TaskDefinition) As Task
            Directory.CreateDirectory(folderPath)
            File.WriteAllText(IO.Path.Combine(folderPath, path & ".json"), JsonConvert.SerializeObject(definition, jsonSettings))
            Return New Task With {.Name = path, .Definition = definition}
        End Function

        ' Triggers are kept with their type, so a TimeTrigger reads back as one.
        Private Shared ReadOnly jsonSettings As New JsonSerializerSettings With {
            .TypeNameHandling = TypeNameHandling.Auto, .Formatting = Formatting.Indented}
    End Class

    Public Class Task
        Public Property Name As String
        Public Property Definition As TaskDefinition
    End Class

    Public Class TaskDefinition
        Public Property RegistrationInfo As New TaskRegistrationInfo
        Public Property Triggers As New List(Of Trigger)
        Public Property Actions As New List(Of ExecAction)
        Public Property Settings As New TaskSettings
        Public Property Principal As New TaskPrincipal
    End Class

    Public Class TaskRegistrationInfo
        Public Property Description As String
    End Class

    Public MustInherit Class Trigger
        Public Property Enabled As Boolean = True
        Public Property StartBoundary As Date
        Public Property Repetition As New RepetitionPattern

        ''' <summary>The start and, when set, the repetition.</summary>
        Public Overrides Function ToString() As String
            Dim texto As String = "At " & StartBoundary.ToString("yyyy-MM-dd HH:mm")
            If Repetition.Interval > TimeSpan.Zero Then texto &= ", then every " & Repetition.Interval.ToString
            Return texto & If(Enabled, "", " (disabled)")
        End Function
    End Class

    Public Class RepetitionPattern
        Public Property Interval As TimeSpan
    End Class

    Public Class TimeTrigger
        Inherits Trigger
    End Class

    Public Class ExecAction
        Public Property Path As String
        Public Property Arguments As String
        Public Property WorkingDirectory As String

        Public Sub New(ByVal path As String, ByVal arguments As String, ByVal workingDirectory As String)
            Me.Path = path
            Me.Arguments = arguments
            Me.WorkingDirectory = workingDirectory
        End Sub

        Public Overrides Function ToString() As String
            Return Path & " " & Arguments
        End Function
    End Class

    Public Class TaskSettings
        Public Property Enabled As Boolean = True
        Public Property WakeToRun As Boolean
        Public Property ExecutionTimeLimit As TimeSpan
        Public Property StartWhenAvailable As Boolean
        Public Property AllowDemandStart As Boolean
    End Class

    Public Class TaskPrincipal
        Public Property RunLevel As TaskRunLevel
    End Class

    Public Enum TaskRunLevel
        LUA
        Highest
    End Enum
End Namespace
