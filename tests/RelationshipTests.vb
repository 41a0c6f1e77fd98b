''' <summary>
''' Checks how a device's relationship is repaired when it is read with the fix on, asserting both
''' the relationship it settles on and the console messages it writes. It also checks how
''' HSGetParent resolves a feature's parent through the device list. Each test uses AddDevice to put
''' devices into the shared device list, keyed by ref, and then calls Repair on one of them. Every
''' device that a repair looks at must therefore be added before that call. xUnit builds a new
''' instance for each test, so this constructor runs first every time.
''' </summary>
Public Class RelationshipTests

    Public Sub New()
        ' Resets the process-wide globals. Without it, devices from an earlier test would stay in
        ' the list and could be picked up as parents or associated devices here.
        AsHost()
    End Sub

    <Fact>
    Public Sub ParentIsFoundThroughTheDeviceList()
        Dim parent As DeviceClass = AddDevice(1, eRelationship.Parent_Root, 2)
        ' Device 2 is a feature whose single associated ref, 1, is in the list, so the lookup
        ' returns that same object.
        Assert.Same(parent, AddDevice(2, eRelationship.Child, 1).HSGetParent())
        ' A feature with two associated refs gets no parent, even though ref 1 exists.
        Assert.Null(AddDevice(3, eRelationship.Child, 1, 2).HSGetParent())
        ' Ref 9 was never added, so the lookup finds nothing.
        Assert.Null(AddDevice(4, eRelationship.Child, 9).HSGetParent())
        Assert.Null(AddDevice(5, eRelationship.Standalone).HSGetParent())
    End Sub

    <Fact>
    Public Sub NewDeviceListedByAParentBecomesItsFeature()
        AddDevice(1, eRelationship.Parent_Root, 2)
        ' No associated devices are passed, so its list stays Nothing, as on a new device.
        Dim feature As DeviceClass = AddDevice(2, eRelationship.Not_Set)

        Dim log As String = Repair(feature)

        Assert.Equal(eRelationship.Child, feature.HSRelationshipRaw)
        ' The list now holds the ref of the parent that lists it, written as text.
        Assert.Equal("1", feature.HSAssociatedDevices_List)
        Assert.Contains("found a device (1), so marking as feature", log)
        Assert.DoesNotContain("Error", log)
    End Sub

    <Fact>
    Public Sub NotSetIsWorkedOutFromTheAssociatedDevices()
        ' Several associated devices: a parent, whose features are then made to point back to it.
        Dim parent As DeviceClass = AddDevice(10, eRelationship.Not_Set, 11, 12)
        AddDevice(11, eRelationship.Child, 10)
        ' Ref 12 is Standalone and points at 99, yet the repair rewrites it as a feature whose
        ' only associated device is 10.
        Dim stray As DeviceClass = AddDevice(12, eRelationship.Standalone, 99)
        Dim log As String = Repair(parent)
        Assert.Equal(eRelationship.Parent_Root, parent.HSRelationshipRaw)
        Assert.Contains("D10 now set as Device", log)
        Assert.Contains("device parent has been added as a single associated device", log)
        Assert.Equal(eRelationship.Child, stray.HSRelationshipRaw)
        Assert.Equal("10", stray.HSAssociatedDevices_List)

        ' One associated device: the opposite of a parent or feature, Standalone when it is missing.
        Dim feature As DeviceClass = AddDevice(20, eRelationship.Not_Set, 21)
        ' The single associated device is a parent, so 20 becomes its feature.
        AddDevice(21, eRelationship.Parent_Root, 20)
        Assert.Contains("D20 now set as feature", Repair(feature))
        Assert.Equal(eRelationship.Child, feature.HSRelationshipRaw)

        Dim root As DeviceClass = AddDevice(30, eRelationship.Not_Set, 31)
        ' The single associated device is a feature, so 30 becomes its parent.
        AddDevice(31, eRelationship.Child, 30)
        Assert.Contains("D30 now set as Device", Repair(root))
        Assert.Equal(eRelationship.Parent_Root, root.HSRelationshipRaw)

        ' Ref 41 is never added, which yields Standalone.
        Dim orphan As DeviceClass = AddDevice(40, eRelationship.Not_Set, 41)
        Assert.Contains("D40 now set as standalone legacy device", Repair(orphan))
        Assert.Equal(eRelationship.Standalone, orphan.HSRelationshipRaw)

        ' Any other relationship there leaves it Not_Set, which is logged as unknown.
        Dim unknown As DeviceClass = AddDevice(50, eRelationship.Not_Set, 51)
        ' Ref 51 is Standalone, which is neither parent nor feature, so 50 stays Not_Set.
        AddDevice(51, eRelationship.Standalone)
        Assert.Contains("D50 has an unknown relationship type! Type: Not_Set", Repair(unknown))

        ' No associated devices, and only a device that is no parent lists it.
        Dim lone As DeviceClass = AddDevice(60, eRelationship.Not_Set)
        ' Ref 61 lists 60 but is no parent, so the repair logs an error and falls back to
        ' standalone.
        AddDevice(61, eRelationship.Standalone, 60)
        log = Repair(lone)
        Assert.Contains("its not a device parent! ERROR!", log)
        Assert.Contains("D60 was set as UNSET, now set as standalone device", log)
        Assert.Equal(eRelationship.Standalone, lone.HSRelationshipRaw)
    End Sub

    <Fact>
    Public Sub ParentWithoutAListBecomesStandalone()
        Dim parent As DeviceClass = AddDevice(1, eRelationship.Parent_Root)
        Assert.Contains("D1 now set as standalone device", Repair(parent))
        Assert.Equal(eRelationship.Standalone, parent.HSRelationshipRaw)

        Dim emptied As DeviceClass = AddDevice(2, eRelationship.Parent_Root)
        ' The list is now empty rather than Nothing, and this repair leaves Parent_Root alone,
        ' unlike the case above.
        emptied.HSAssociatedDevice_ClearAll()
        Repair(emptied)
        Assert.Equal(eRelationship.Parent_Root, emptied.HSRelationshipRaw)
    End Sub

    <Fact>
    Public Sub StandaloneWithAssociatedDevicesTakesTheirLead()
        Dim feature As DeviceClass = AddDevice(80, eRelationship.Standalone, 81)
        AddDevice(81, eRelationship.Parent_Root, 80)
        Repair(feature)
        Assert.Equal(eRelationship.Child, feature.HSRelationshipRaw)

        Dim root As DeviceClass = AddDevice(90, eRelationship.Standalone, 91)
        AddDevice(91, eRelationship.Child, 90)
        Repair(root)
        Assert.Equal(eRelationship.Parent_Root, root.HSRelationshipRaw)

        Dim pair As DeviceClass = AddDevice(100, eRelationship.Standalone, 101)
        ' Neither side is a parent or feature, so the link is dropped from 100.
        AddDevice(101, eRelationship.Standalone, 100)
        Repair(pair)
        Assert.Equal(eRelationship.Standalone, pair.HSRelationshipRaw)
        Assert.Equal(0, pair.HSAssociatedDevices_Count)

        Dim unanswered As DeviceClass = AddDevice(110, eRelationship.Standalone, 111)
        ' Ref 111 is a parent but lists 112, not 110, so 110 loses its associations.
        AddDevice(111, eRelationship.Parent_Root, 112)
        Assert.Contains("D110 is set as standalone legacy device but has features, removing features", Repair(unanswered))
        Assert.Equal(0, unanswered.HSAssociatedDevices_Count)

        Dim parent As DeviceClass = AddDevice(120, eRelationship.Standalone, 121, 122)
        ' Ref 121 lists nothing back, but 122 does, and that is enough to make 120 a parent.
        AddDevice(121, eRelationship.Child)
        AddDevice(122, eRelationship.Child, 120)
        Assert.Contains("D120 is set as standalone legacy device but has multiple associated features", Repair(parent))
        Assert.Equal(eRelationship.Parent_Root, parent.HSRelationshipRaw)

        Dim notParent As DeviceClass = AddDevice(130, eRelationship.Standalone, 131, 132)
        ' Ref 131 is a feature listing two devices, and 132 lists none, so 130 stays Standalone.
        AddDevice(131, eRelationship.Child, 130, 132)
        AddDevice(132, eRelationship.Child)
        Repair(notParent)
        Assert.Equal(eRelationship.Standalone, notParent.HSRelationshipRaw)

        ' An associated device that is no longer in the list does not list this one back.
        Dim stale As DeviceClass = AddDevice(140, eRelationship.Standalone, 141)
        Assert.DoesNotContain("Error", Repair(stale))
        Assert.Equal(0, stale.HSAssociatedDevices_Count)

        ' Ref 151 is never added, yet 152 pointing back still makes 150 a parent without logging
        ' an error.
        Dim partlyDeleted As DeviceClass = AddDevice(150, eRelationship.Standalone, 151, 152)
        AddDevice(152, eRelationship.Child, 150)
        Assert.DoesNotContain("Error", Repair(partlyDeleted))
        Assert.Equal(eRelationship.Parent_Root, partlyDeleted.HSRelationshipRaw)
    End Sub

    <Fact>
    Public Sub FeatureNeedsOneParentThatListsIt()
        ' A feature that lists two devices is turned into a parent.
        Dim twoParents As DeviceClass = AddDevice(1, eRelationship.Child, 2, 3)
        Assert.Contains("D1 is set as feature but references more than one device", Repair(twoParents))
        Assert.Equal(eRelationship.Parent_Root, twoParents.HSRelationshipRaw)

        Dim unlisted As DeviceClass = AddDevice(10, eRelationship.Child, 11)
        ' Ref 11 lists only 12, so 10 becomes Standalone but keeps 11 in its list.
        AddDevice(11, eRelationship.Parent_Root, 12)
        Assert.Contains("D10 is set as feature but the associated device parent does not reference this feature", Repair(unlisted))
        Assert.Equal(eRelationship.Standalone, unlisted.HSRelationshipRaw)
        Assert.Equal("11", unlisted.HSAssociatedDevices_List)

        Dim missing As DeviceClass = AddDevice(20, eRelationship.Child, 21)
        Assert.Contains("D20 is set as feature but does not reference a valid device parent", Repair(missing))
        Assert.Equal(eRelationship.Standalone, missing.HSRelationshipRaw)

        Dim none As DeviceClass = AddDevice(30, eRelationship.Child)
        Assert.Contains("D30 is set as feature but does not referenc any device parent", Repair(none))
        Assert.Equal(eRelationship.Standalone, none.HSRelationshipRaw)
    End Sub

End Class
