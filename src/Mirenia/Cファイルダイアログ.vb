' Wraps the Windows Forms save, open and folder dialogs in Boolean methods that return True only
' when the user confirms with OK. The chosen path comes back through the ByRef argument, and on
' cancel that argument keeps its input. ダイアログタイトル, フィルター and フィルターデフォルトNo apply to every later
' call on the same instance, and an empty title or filter falls back to each method's own default.
' The constants hold ready filter strings in label|pattern pairs.
Option Explicit On
Option Compare Binary


Namespace Mirenia
Public Class Cファイルダイアログ

    ''' <summary>
    ''' Only ファイル保存 writes this.
    ''' </summary>
    Friend strエラー情報 As String = ""
    Friend ダイアログタイトル As String = ""
    Friend フィルター As String = ""
    ''' <summary>
    ''' FilterIndex counts pairs from 1, so with フィルター_dat_csv a value of 2 preselects the CSV pair;
    ''' it is used only when フィルター is non-empty.
    ''' </summary>
    Friend フィルターデフォルトNo As Integer = 0

    Friend Const フィルター_all As String =
        "すべてのファイル(*.*)|*.*"
    Friend Const フィルター_txt As String =
        "テキストファイル(*.txt)|*.txt|" &
        "すべてのファイル(*.*)|*.*"
    Friend Const フィルター_dat_csv As String =
        "ＤＡＴファイル(*.dat)|*.dat|" &
        "ＣＳＶファイル(*.csv)|*.csv|" &
        "すべてのファイル(*.*)|*.*"
    Friend Const フィルター_dat_csv_txt As String =
        "ＤＡＴファイル(*.dat)|*.dat|" &
        "ＣＳＶファイル(*.csv)|*.csv|" &
        "テキストファイル(*.txt)|*.txt|" &
        "すべてのファイル(*.*)|*.*"
    Friend Const フィルター_txt_csv As String =
        "テキストファイル(*.txt)|*.txt|" &
        "ＣＳＶファイル(*.csv)|*.csv|" &
        "すべてのファイル(*.*)|*.*"

    ''' <summary>
    ''' Any exception, such as a Nothing folder failing on .Length, lands in strエラー情報 and gives
    ''' False. The Finally disposes the dialog on every path.
    ''' </summary>
    Friend Function ファイル保存(ByVal str保存先フォルダー As String, ByRef str保存ファイル名 As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim dlgSave As New System.Windows.Forms.SaveFileDialog()

        Try
            With dlgSave
                If ダイアログタイトル = "" Then
                    .Title = "ファイル出力先の選択"
                Else
                    .Title = ダイアログタイトル
                End If
                If フィルター = "" Then
                    .Filter = フィルター_txt
                    .FilterIndex = 1
                Else
                    .Filter = フィルター
                    .FilterIndex = フィルターデフォルトNo

                End If
                .FileName = str保存ファイル名

                ' Length converts to Boolean, so any non-zero length uses the given folder and
                ' zero falls back to Documents.
                If str保存先フォルダー.Length Then
                    .InitialDirectory = str保存先フォルダー
                Else
                    .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                End If
                ' Restores the process's current directory after the dialog closes, so browsing
                ' does not shift relative paths elsewhere in the program.
                .RestoreDirectory = True

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    str保存ファイル名 = .FileName
                    blnReturn = True
                End If
            End With
        Catch ex As Exception
            strエラー情報 = ex.Message
        Finally
            dlgSave.Dispose()
        End Try

        Return (blnReturn)

    End Function

    ''' <summary>
    ''' Has no Try, so dialog exceptions reach the caller. CheckFileExists and CheckPathExists make
    ''' the dialog itself refuse paths that do not exist.
    ''' </summary>
    Friend Overloads Function ファイル選択(ByVal str指定フォルダー As String, ByRef str指定ファイル名 As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim dlgOpen As New System.Windows.Forms.OpenFileDialog()

        With dlgOpen
            .FileName = str指定ファイル名
            If str指定フォルダー.Length Then
                .InitialDirectory = str指定フォルダー
            Else
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
            If フィルター = "" Then
                .Filter = "ＤＡＴファイル(*.dat)|*.dat|" &
                    "ＣＳＶファイル(*.csv)|*.csv|" &
                    "すべてのファイル(*.*)|*.*"
                ' Index 3 preselects the all-files pair of this default filter.
                .FilterIndex = 3
            Else
                .Filter = フィルター
                .FilterIndex = フィルターデフォルトNo
            End If
            If ダイアログタイトル = "" Then
                .Title = "使用するファイルを選択してください"
            Else
                .Title = ダイアログタイトル
            End If
            .RestoreDirectory = True
            .CheckFileExists = True
            .CheckPathExists = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                str指定ファイル名 = .FileName
                blnReturn = True
            End If
        End With
        dlgOpen.Dispose()
        Return blnReturn

    End Function

    ''' <summary>
    ''' A Nothing strパス also counts as empty, because VB compares Nothing equal to "", so the start
    ''' becomes Documents. Browsing is rooted at the desktop.
    ''' </summary>
    Friend Overloads Function フォルダ選択(ByRef strパス As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim dlgFolder As New System.Windows.Forms.FolderBrowserDialog()

        With dlgFolder
            If ダイアログタイトル = "" Then
                .Description = "フォルダを選択してください"
            Else
                .Description = ダイアログタイトル
            End If
            .RootFolder = System.Environment.SpecialFolder.Desktop
            If strパス = "" Then
                .SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            Else
                .SelectedPath = strパス
            End If
            .ShowNewFolderButton = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                strパス = .SelectedPath
                blnReturn = True
            End If
        End With
        dlgFolder.Dispose()

        Return blnReturn
    End Function
End Class
End Namespace
