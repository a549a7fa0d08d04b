Imports System.Windows.Automation

Module Automation
    ''' <summary>
    ''' Returns the address-bar text of the window, or an empty string when the bar is not found,
    ''' exposes no pattern, or any automation call throws.
    ''' </summary>
    Public Function getChromeURLForHandle(hwnd As IntPtr) As Object
        Try
            Dim root As AutomationElement = AutomationElement.FromHandle(hwnd)
            ' Matches this exact accessible name anywhere in the window's subtree, so the search
            ' walks every descendant until it finds one.
            Dim element As AutomationElement = root.FindFirst(TreeScope.Descendants, New PropertyCondition(AutomationElement.NameProperty, "Address and search bar"))
            If (element IsNot Nothing) Then
                Dim patterns() As AutomationPattern = element.GetSupportedPatterns()
                If (patterns.Length > 0) Then
                    ' Takes the first supported pattern and casts it to ValuePattern; if that
                    ' pattern is of another kind, the cast throws and the catch returns an empty
                    ' string.
                    Dim elementValuePattern As ValuePattern = element.GetCurrentPattern(patterns(0))
                    Return elementValuePattern.Current.Value
                End If
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Function getEdgeURLForHandle(hwnd As IntPtr) As Object
        Try
            Dim root As AutomationElement = AutomationElement.FromHandle(hwnd)
            Dim element As AutomationElement = root.FindFirst(TreeScope.Descendants, New PropertyCondition(AutomationElement.AutomationIdProperty, "addressEditBox"))
            If (element IsNot Nothing) Then
                Dim patterns() As AutomationPattern = element.GetSupportedPatterns()
                If (patterns.Length > 0) Then
                    Dim elementValuePattern As ValuePattern = element.GetCurrentPattern(patterns(0))
                    Return elementValuePattern.Current.Value
                End If
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Function getFirefoxURLForHandle(hwnd As IntPtr) As Object
        ' The field's accessible name embeds the search engine label, so each label is tried in
        ' turn and the first match wins.
        Dim searchEngines() As String = {"Google", "Amazon.com", "Bing", "DuckDuckGo"}
        Dim i As Integer
        For i = 0 To searchEngines.Length - 1
            Try
                Dim root As AutomationElement = AutomationElement.FromHandle(hwnd)
                ' Requires both the exact name and an edit control, so other elements with the
                ' same name are skipped.
                Dim element As AutomationElement = root.FindFirst(TreeScope.Descendants, New AndCondition({New PropertyCondition(AutomationElement.NameProperty, "Search with " & searchEngines(i) & " or enter address"), New PropertyCondition(AutomationElement.ControlTypeProperty, ControlType.Edit)}))
                If (element IsNot Nothing) Then
                    Dim patterns() As AutomationPattern = element.GetSupportedPatterns()
                    If (patterns.Length > 0) Then
                        For x = 0 To patterns.Length - 1
                            ' Searches by pattern name instead of taking the first, since the
                            ' field can expose several patterns.
                            If (patterns(x).ProgrammaticName = "ValuePatternIdentifiers.Pattern") Then
                                Dim elementValuePattern As ValuePattern = element.GetCurrentPattern(patterns(x))
                                Console.WriteLine("FireFox URL found: " & elementValuePattern.Current.Value)
                                Return elementValuePattern.Current.Value
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        Next i
    End Function
    Public Function GetEdgeCommandsWindow(edgeWindow As AutomationElement) As AutomationElement
        ' Looks only at direct children, not deeper descendants.
        Return edgeWindow.FindFirst(TreeScope.Children, New AndCondition({New PropertyCondition(AutomationElement.ControlTypeProperty, ControlType.Window), New PropertyCondition(AutomationElement.NameProperty, "Microsoft Edge")}))
    End Function
    Public Function GetChromeCommandsWindow(chromeWindow As AutomationElement) As AutomationElement
        Return chromeWindow.FindFirst(TreeScope.Children, New AndCondition({New PropertyCondition(AutomationElement.ControlTypeProperty, ControlType.Pane), New PropertyCondition(AutomationElement.NameProperty, "Google Chrome")}))
    End Function
    Public Function GetEdgeUrl(edgeCommandsWindow As AutomationElement) As String
        Try
            Dim edgeUrlElement As AutomationElement = edgeCommandsWindow.FindFirst(TreeScope.Children, New PropertyCondition(AutomationElement.AutomationIdProperty, "addressEditBox"))
            ' Integer.MaxValue reads the whole text range with no length cap; a missing element
            ' throws here and the catch returns an empty string.
            Return CType(edgeUrlElement.GetCurrentPattern(TextPattern.Pattern), TextPattern).DocumentRange.GetText(Integer.MaxValue)
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Function GetChromeUrl(chromeCommandsWindow As AutomationElement) As String
        Try
            ' Matches this exact name among direct children only.
            Dim chromeUrlElement As AutomationElement = chromeCommandsWindow.FindFirst(TreeScope.Children, New PropertyCondition(AutomationElement.NameProperty, "Address and search"))
            Return CType(chromeUrlElement.GetCurrentPattern(TextPattern.Pattern), TextPattern).DocumentRange.GetText(Integer.MaxValue)
        Catch ex As Exception
        End Try
        Return ""
    End Function
End Module
