' Exposes a kernel object and its managing object to a property grid, hiding link, tooltip,
' rollover, event-action and code entries. The first four still return the base-class values,
' while Code reads from the managing object, which the constructor stores.
Option Explicit On
Imports LMWebCreatorKernelRes10
Imports System.ComponentModel

Public Class SocialPropertyClass : Inherits ClassBasePropertiesObject


    Private m_Social As OBJFacebook = Nothing

    Sub New(ByVal objet As LMHypKernelWrp10.CLMObject, manobjet As KernelManageObject.CLMManageObject)
        SetObjectBase(objet)
        ' DirectCast throws InvalidCastException unless manobjet is an OBJFacebook.
        m_Social = DirectCast(manobjet, OBJFacebook)
    End Sub

    ''' <summary>
    ''' Overloads hides the base member; Browsable(False) keeps it off the grid while reads still
    ''' reach MyBase.
    ''' </summary>
    <Browsable(False)> _
    Public Overloads ReadOnly Property Link() As LMWebCreatorKernelRes10.CLink
        Get
            Return MyBase.Link
        End Get
    End Property

    <Browsable(False)> _
    Public Overloads ReadOnly Property ToolTip() As String
        Get
            Return MyBase.ToolTip
        End Get
    End Property

    <Browsable(False)> _
    Public Overloads ReadOnly Property RollOver() As String
        Get
            Return MyBase.RollOver
        End Get
    End Property

    <Browsable(False)> _
    Public Overloads ReadOnly Property Event_Action() As String
        Get
            Return MyBase.Event_Action
        End Get
    End Property

    <Browsable(False)> _
    Public Overloads ReadOnly Property Code() As String
        Get
            ' Read from the managing object, not the base properties object.
            Return m_Social.m_socialobj
        End Get
    End Property

End Class
