Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Media
''' <summary> 
''' Helper functions for navigating control trees 
''' </summary> 
Module TreeHelpers

    ''' <summary> 
    ''' Returns the parent node of the specified FrameworkElement in 
    ''' the visual tree. 
    ''' </summary> 
    ''' <param name="node">The node to find the parent of</param> 
    ''' <returns>The Parent node or Nothing if no parent could be found</returns>    

    Public Function GetVisualParent(ByVal node As FrameworkElement) As FrameworkElement
        Return TryCast(VisualTreeHelper.GetParent(node), FrameworkElement)
    End Function

    ''' <summary> 
    ''' Gets all visual ancestors of the specified node 
    ''' </summary> 
    ''' <param name="node">The node to get the ancestors of.</param> 
    ''' <returns>An enumeration of FrameworkElements</returns>    
    Public Function GetVisualAncestors(ByVal node As FrameworkElement) As IEnumerable(Of FrameworkElement)
        ' Ancestors are listed nearest first. The list is empty when the node has no parent.
        Dim parents As New List(Of FrameworkElement)
        Dim parent As FrameworkElement = GetVisualParent(node)
        ' The walk stops at the first parent that is not a FrameworkElement, so the list can end
        ' below the tree's root.
        While parent IsNot Nothing
            parents.Add(parent)
            parent = GetVisualParent(parent)
        End While
        Return parents
    End Function
End Module
