' Keeps observations in a list while tracking, per observation type, a GroupStats record. Each
' record holds a count, an a-priori variance factor, and the redundancy and least-squares sums
' that observations add during statistics. Add, AddRange and Clear keep the dictionary in step
' with the list, so observations must go in through them. A type's group must also exist before
' its a-priori variance can be set.
Namespace Adjustment

    Public Class ObservationsCollection : Inherits List(Of Observation)

        '=================================================================================
        'Container
        '=================================================================================

        Private container As New Dictionary(Of Observation.Type, ObservationsCollection.GroupStats)

        Public Class GroupStats

            ''' <summary>
            ''' AposterioriVariance divides the least-squares sum by the redundancy, so 12.5 over 5
            ''' gives 2.5. Zero redundancy gives an infinite or NaN result.
            ''' </summary>
            Public Property ObsCount As Integer = 0
            Public Property Redundancy As Double = 0
            Public Property LeastSquares As Double
            ''' <summary>
            ''' Factor multiplied into each observation's variance. The default of 1 leaves it
            ''' unchanged.
            ''' </summary>
            Public Property AprioriVariance As Double = 1

            Public ReadOnly Property AposterioriVariance As Double
                Get
                    Return LeastSquares / Redundancy
                End Get
            End Property
        End Class

        '=================================================================================
        'Collection CRUD and related Methods
        '=================================================================================

        Public Overloads Sub Add(ByVal ob As Observation)
            ' Overloads hides List.Add only for calls typed as ObservationsCollection. Adds made
            ' through a List(Of Observation) reference skip the count.
            MyBase.Add(ob)
            If container.ContainsKey(ob.ObservationType) Then
                container(ob.ObservationType).ObsCount += 1
            Else
                container.Add(ob.ObservationType, New GroupStats With {.ObsCount = 1})
            End If
        End Sub
        Public Overloads Sub AddRange(ByVal obs As IEnumerable(Of Observation), type As Observation.Type)
            ' Every item is counted under the given type, whatever its own ObservationType.
            MyBase.AddRange(obs)
            If container.ContainsKey(type) Then
                container(type).ObsCount += obs.Count
            Else
                container.Add(type, New GroupStats With {.ObsCount = obs.Count})
            End If
        End Sub
        Public Overloads Sub AddRange(ByVal obs As IEnumerable(Of Observation))
            MyBase.AddRange(obs)
            ' Each item is counted under its own type.
            For Each o As Observation In obs
                Dim type = o.ObservationType
                If container.ContainsKey(type) Then
                    container(type).ObsCount += 1
                Else
                    container.Add(type, New GroupStats With {.ObsCount = 1})
                End If
            Next
        End Sub
        Public Shadows Sub Clear()
            ' Shadows applies only through this type. Clearing through a base List reference
            ' leaves the dictionary filled.
            MyBase.Clear()
            container.Clear()
        End Sub
        Public Sub AddAprioriVariance(ByVal obsType As Observation.Type, ByVal value As Double)
            ' Throws KeyNotFoundException if no observation of that type was added.
            container(obsType).AprioriVariance = value
        End Sub
        Public Sub ApplyAprioriVariances()
            ' Multiplies each observation's variance by its group's factor, so calling this twice
            ' applies the factor twice.
            For Each ob As Observation In Me
                ob.ApplyAprioriVariance(Me.container(ob.ObservationType).AprioriVariance)
            Next
        End Sub
        Public Function ContainsOfType(ByVal type As Observation.Type) As Boolean
            Return container.ContainsKey(type)
        End Function

        '=================================================================================
        'Container's Methods
        '=================================================================================

        Public ReadOnly Property ContainedTypes() As Dictionary(Of Observation.Type, ObservationsCollection.GroupStats)
            Get
                Return container
            End Get
        End Property

        Public ReadOnly Property Stats(ByVal type As Observation.Type) As ObservationsCollection.GroupStats
            Get
                Return container(type)
            End Get
        End Property
        Public ReadOnly Property Stats As GroupStats
            Get
                ' Builds a new aggregate on every call, totalling all types, with AprioriVariance
                ' at its default of 1.
                Return New GroupStats With {.ObsCount = Me.Count, _
                                            .LeastSquares = container.Values.Sum(Function(g) g.LeastSquares), _
                                            .Redundancy = container.Values.Sum(Function(g) g.Redundancy)}
            End Get
        End Property

    End Class

End Namespace
