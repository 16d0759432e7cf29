/*
 * Tests the profile data store directly: hashed passwords and password changes, rights drawn from
 * the user, its groups and group 2, adding, updating and deleting users and groups with per-table
 * default groups, and linking domain accounts from an XML directory file. Open creates a test site
 * and initializes a ProfileData, and each test disposes it at the end. Key reads the primary key
 * from either a user or a group wrapper, so one helper serves both kinds of Add call.
 */
using System;
using System.IO;
using Galtarix.PrivateProfileDataCom;
using Xunit;

public class PrivateProfileDataComTests
{
    static ProfileData Open()
    {
        TestSite.Create();
        var data = new ProfileData();
        data.InitProfileData();
        return data;
    }

    /// <summary>
    /// Anything that is not an IUserInfo is cast to IGroupInfo, so passing any other object throws
    /// InvalidCastException.
    /// </summary>
    static int Key(object wrapper) => (int)(wrapper is IUserInfo u ? u.ProfilePrimaryKey : ((IGroupInfo)wrapper).ProfilePrimaryKey);

    [Fact] // 051a
    public void Login_ChecksTheHashedPassword_ChangesIt_LogsOut()
    {
        var data = Open();
        var jane = data.AddUser("jane", "secret", "Jane Roe", "", false, 0, "", false, 20);
        // The stored password is not the plain text given to AddUser.
        Assert.NotEqual("secret", jane.UserPwd);
        // A new site already holds an Admin user with an empty password.
        Assert.True(data.ValidateUser("Admin", ""));
        Assert.False(data.ValidateUser("jane", "wrong"));
        Assert.False(data.ValidateUser("nobody", ""));
        Assert.True(data.ValidateUser("jane", "secret"));
        // A successful login fills the current-user properties. The profile ID equals jane's key
        // and the time-out is the int 20.
        Assert.Equal(new object[] { "jane", "Jane Roe", Key(jane), 20 }, new[] { data.UserID, data.UserName, data.UserProfileID, data.TimeOut });

        // The old password must match before a change is accepted. Afterwards only the new one
        // validates.
        Assert.False(data.ChangePassword("jane", "wrong", "new"));
        Assert.True(data.ChangePassword("jane", "secret", "new"));
        Assert.False(data.ValidateUser("jane", "secret"));
        Assert.True(data.ValidateUser("jane", "new"));
        data.Logout();
        Assert.False(data.IsCurrentlyLoggedin);
        data.Dispose();
    }

    [Fact] // 051b
    public void Rights_ComeFromTheUserItsGroupsAndEveryone()
    {
        var data = Open();
        int jane = Key(data.AddUser("jane", "pw", "Jane", "", false, 0, "", false, 0));
        Key(data.AddUser("bob", "pw", "Bob", "", false, 0, "", false, 0));
        int scanning = Key(data.AddGroup("Scanning", "", false, 0, "", 0));
        data.AddUserGroupRelationship(jane, scanning);
        data.AddProfileRight(scanning, 3, "7");
        // Group 2 gets right "4" of table 2. In 051c, group 2 has both existing users as members.
        data.AddProfileRight(2, 2, "4");
        Assert.True(data.ValidateUser("jane", "pw"));
        Assert.True(data.HasRight(3, "7"));
        Assert.False(data.HasRight(3, "8"));
        // DoesProfileHaveRight looks only at the profile itself. Jane holds "7" only through
        // Scanning, so this is false while HasRight above is true.
        Assert.False(data.DoesProfileHaveRight(jane, 3, "7"));
        Assert.False(data.NoUsersAssignedToItem(3, "7"));
        Assert.True(data.NoUsersAssignedToItem(3, "8"));
        // False means some user holds both rights: jane, through Scanning and through group 2.
        Assert.False(data.NoUsersWithTwoRights(3, "7", 2, "4"));
        Assert.Equal(1, data.GetAssignedUsersColl(3, "7").Count + data.GetAssignedGroupsColl(3, "7").Count);

        data.AddProfileRight(jane, 1, "6");
        Assert.Equal("Reports", ((IRightItem)data.GetAssignedRightItemsColl(jane, 1).Item(1)).name);
        // With "6" assigned to jane, seven other items of table 1 remain available to her.
        Assert.Equal(7, data.GetAvailableRightItemsColl(jane, 1).Count);
        Assert.False(((IUserInfo)data.GetUsersColl()["jane"]).IsAdminUser());
        data.AddProfileRight(scanning, 1, "1");
        // Admin status follows from rights. Giving Scanning right "1" of table 1 makes its member
        // jane an admin user.
        Assert.True(((IUserInfo)data.GetUsersColl()["jane"]).IsAdminUser());
        // Admin and jane are now both admin users.
        Assert.Equal(2, data.GetAdminUsers().Count);

        data.RemoveUserGroupRelationship(jane, scanning);
        // Leaving the group removes its rights from jane. With no other holder, item "7" is again
        // unassigned.
        Assert.False(data.HasRight(3, "7"));
        Assert.True(data.NoUsersAssignedToItem(3, "7"));
        data.Dispose();
    }

    [Fact] // 051c; a 16-bit position finds a user and a group
    public void UsersAndGroups_AddUpdateDelete_DefaultGroup()
    {
        var data = Open();
        int jane = Key(data.AddUser("jane", "pw", "Jane", "", false, 0, "", false, 0));
        // User IDs are compared without case, so "JANE" counts as a duplicate and throws
        // ArgumentException.
        Assert.Throws<ArgumentException>(() => data.AddUser("JANE", "pw", "Jane", "", false, 0, "", false, 0));
        int scanning = Key(data.AddGroup("Scanning", "", false, 0, "", 0));
        // Passing the stored hash back as the password leaves the password unchanged, which the
        // login check below confirms.
        data.UpdateUser(jane, "jane", (string)data.GetUserInfo(jane).UserPwd, "Jane Roe", "clerk", 0);
        data.UpdateUserTimeOut(jane, 15);
        data.UpdateGroupTimeOut(scanning, 5);
        var user = data.GetUserInfo(jane);
        Assert.Equal(new object[] { "Jane Roe", 15 }, new[] { user.name, user.TimeOut });
        Assert.True(data.ValidateUser("jane", "pw"));
        Assert.Equal(2, data.GetMemberUsersColl(2).Count);
        Assert.Equal(1, data.GetNonMemberGroupsColl(jane).Count);

        // Deleting profile key 1 is refused with InvalidOperationException.
        Assert.Throws<InvalidOperationException>(() => data.DeleteUser(1));
        Assert.Equal("Everyone", data.GetDefaultGroup(3));
        var name = "Scanning";
        // The group is passed by name, by ref, and becomes the default for table 3 in place of
        // Everyone.
        data.SetDefaultGroup(3, ref name);
        data.LinkToDefaultGroupForNewItem(3, "12");
        Assert.True(data.DoesProfileHaveRight(scanning, 3, "12"));
        data.DeleteGroup(scanning);
        // Deleting the group that was the default makes table 3's default ID read 3.
        Assert.Equal(3, data.GetDefaultGroupID(3));
        data.DeleteUser(jane);
        // Only one user is left after jane is deleted, and two groups are left after Scanning is
        // deleted.
        Assert.Equal(1, data.GetUsersColl().Count);
        Assert.Equal(2, data.GetGroupsColl().Count);
        Assert.NotNull(data.GetUsersColl()[(short)1]);
        Assert.NotNull(data.GetGroupsColl()[(short)1]);
        data.Dispose();
    }

    [Fact] // 051d
    public void DomainLinking_LinksFromTheDirectory_LogsInThroughIt_Syncs()
    {
        // A unique temp file keeps parallel or repeated runs from sharing a directory.
        var directory = Path.Combine(Path.GetTempPath(), "netdir-" + Guid.NewGuid().ToString("N") + ".xml");
        // The {0} slot holds asmith for the first write and is emptied for the second, so asmith
        // drops out of the directory.
        const string domain = "<NetDirectory><Domain Name='CORP' SID='S-1'><User Name='jdoe' SID='S-1-1' Password='pw'/>{0}<Group Name='Scanners' SID='S-1-2'/></Domain></NetDirectory>";
        File.WriteAllText(directory, string.Format(domain, "<User Name='asmith' SID='S-1-3'/>"));
        // The environment variable points the directory lookup at the file. The finally block
        // clears it and deletes the file even if an assert fails.
        Environment.SetEnvironmentVariable("GALTARIX_NETDIRECTORY", directory);
        try
        {
            var data = Open();
            IDomainInfo corp = new DomainInfo();
            var path = "WinNT://corp";
            // The lower-case path resolves to the domain named CORP in the file, with its two
            // users and one group.
            corp.GetDomainFromADsPath(ref path);
            Assert.Equal(new object[] { "CORP", true, 2, 1 }, new object[] { corp.name, corp.Connected, (int)corp.Users.Count, (int)corp.Groups.Count });
            // Domain users are keyed as DOMAIN\name.
            var jdoe = (IUserInfo)corp.Users["CORP\\jdoe"];
            data.LinkUser(ref jdoe);
            path = "WinNT://CORP/asmith";
            data.LinkUserFromADsPath(ref path);
            path = "WinNT://CORP/Scanners";
            data.LinkGroupFromADsPath(ref path);
            // The linked and unlinked lists are rebuilt after linking, before they are read.
            data.InitLinkedUnlinkedUsersGroups();
            Assert.Equal(2, data.GetLinkedUsersColl().Count);
            Assert.Equal(1, data.GetLinkedGroupColl(ref corp).Count);
            // jdoe logs in with the password held in the directory, and the login is marked as not
            // local.
            Assert.True(data.ValidateUser("CORP\\jdoe", "pw"));
            Assert.False(data.IsLocalLogin);

            File.WriteAllText(directory, string.Format(domain, ""));
            IUserInfoColl removed = new UserInfoColl();
            // Once asmith is gone from the directory, the update returns true and puts asmith in
            // the removed collection.
            Assert.True(data.UpdateLinkedUsers(ref removed));
            Assert.Equal("CORP\\asmith", ((IUserInfo)removed[1]).UserID);
            data.DeleteAllLinkedProfiles();
            Assert.Equal(0, data.GetLinkedUsersColl().Count + data.GetLinkedGroupsColl().Count);
            data.Dispose();
        }
        finally
        {
            Environment.SetEnvironmentVariable("GALTARIX_NETDIRECTORY", null);
            File.Delete(directory);
        }
    }
}
