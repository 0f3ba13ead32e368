/*
 * Exposes a set of actions that drive a running Act application, each tagged with a Category path
 * that groups it by view. Each action either opens a view directly, picks one contact, group or
 * company at random and passes it to a UI manager to show, or builds a group lookup from a field
 * name, operator and value and hands the result to the application. The constructor creates only
 * ACTFM, so ACTAPP has to be set by the caller before any method that reads it runs. EventResult
 * lets subscribers attach handlers to a private delegate field.
 */
using System;
using Microsoft.VisualBasic;
using System.ComponentModel;
using Act;
using Act.Framework;
using Act.Framework.Contacts;
using Act.Framework.ComponentModel;
using Act.Framework.Groups;
using Act.Framework.Lookups;
using Act.Framework.Companies;
using Act.UI;
using Act.Shared.Collections;


namespace Application.Samples
{
    /// <summary>
    /// This class is a collection of states that you can perform with the 
    /// Act Application with the click of a button
    /// </summary>
    public class VB
    {
        public ActFramework ACTFM;
        public ActApplication ACTAPP;
        public delegate void EventResultHandler(object Result);
        /// <summary>
        /// Backing delegate for EventResult; it stays null until a handler is added.
        /// </summary>
        private event EventResultHandler EventResultEvent;
        public event EventResultHandler EventResult 
        {
            add 
            {
                // Delegate.Combine appends the handler to the invocation list and accepts a null
                // current list, so the first subscription needs no special case.
                EventResultEvent = (EventResultHandler)System.Delegate.Combine(EventResultEvent, value);
            }
            remove 
            {
                // Delegate.Remove drops the last matching occurrence; removing every handler
                // leaves the field null again.
                EventResultEvent = (EventResultHandler)System.Delegate.Remove(EventResultEvent, value);
            }
        }

        public VB()
        {
            // Only the framework is created here; ACTAPP is left unassigned for the caller to fill
            // in.
            this.ACTFM = new ActFramework();
        }

//===========================================================================
#region  Actions related to the contact detail view
//===========================================================================
        [Category("Views\\ContactDetailView")]
        public void ShowASpecificContact()
        {
            ContactList Contacts;
            Act.Framework.Contacts.Contact Contact;
            System.Random rndNumber;
            Contacts = ACTAPP.ActFramework.Contacts.GetContacts(null);
            // The seed is the current second, 0 to 59, so calls made within the same second pick
            // the same record.
            rndNumber = new System.Random(DateTime.Now.Second);
            // Next(Count) returns 0 to Count - 1; with 5 contacts the index is 0 to 4.
            Contact = Contacts[rndNumber.Next(Contacts.Count)];
            ACTAPP.UIContactManager.ShowContact(Contact);
        }
#endregion
//===========================================================================
#region  Actions related to the group detail view
//===========================================================================
        [Category("Views\\GroupDetailView")]
        public void ShowGroupDetailView()
        {
            ACTAPP.UIGroupManager.ShowDetailView();
        }

        [Category("Views\\GroupDetailView")]
        public GroupList ChangeGroupList(string sField, OperatorEnum Operator, string sValue)
        {
            // The field name is resolved to a descriptor first because the lookup takes a
            // descriptor rather than a name.
            var descriptor = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(sField, true);
            GroupList lst;
            GroupLookup groupLookup;
            // Combines value, operator and descriptor into a lookup whose groups are read on the
            // next line.
            groupLookup = ACTAPP.ActFramework.Lookups.LookupGroupsReplace(sValue, Operator, descriptor);
            lst = groupLookup.GetGroups(null);
            // Storing the list in application state makes it the current group list; the value
            // returned is read back from that state.
            ACTAPP.ApplicationState.CurrentGroupList = lst;
            return ACTAPP.ApplicationState.CurrentGroupList;
        }

        [Category("Views\\GroupDetailView")]
        public void LookupGroup()
        {
            // Reads groups through ACTFM, the framework created in the constructor, not through
            // ACTAPP.ActFramework as the other actions do.
            Act.Framework.Groups.GroupList lst = ACTFM.Groups.GetGroups(null);
            // An empty list is reported with a message box instead of indexing into it.
            if (lst.Count == 0)
            {
                Interaction.MsgBox("There are no Groups in the current database");
            }
            else
            {
                System.Random rndNumber = new System.Random(DateTime.Now.Second);
                Group Group = lst[rndNumber.Next(lst.Count)];
                ACTAPP.UILookupManager.LookupGroup(Group);
            }
        }

        [Category("Views\\GroupDetailView")]
        public void LookupGroups(string sField, Act.Framework.Lookups.OperatorEnum Operator, string sValue)
        {
            Act.Framework.Groups.GroupFieldDescriptor descriptor;
            GroupLookup lookupGroups;
            descriptor = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(sField, true);
            lookupGroups = ACTAPP.ActFramework.Lookups.LookupGroupsReplace(sValue, Operator, descriptor);
            // The matched groups are fetched and passed to the lookup manager in a single step.
            ACTAPP.UILookupManager.LookupGroups(lookupGroups.GetGroups(null));
        }

        [Category("Views\\GroupDetailView")]
        public void ShowASpecificGroup()
        {
            Act.Framework.Groups.GroupList Groups = ACTAPP.ActFramework.Groups.GetGroups(null);
            Act.Framework.Groups.Group Group;
            System.Random rndNumber;
            // With no groups a message box is shown and no view changes.
            if (Groups.Count == 0)
            {
                Interaction.MsgBox("There are no Groups in the current database");
            }
            else
            {
                rndNumber = new System.Random(DateTime.Now.Second);
                Group = Groups[rndNumber.Next(Groups.Count)];
                ACTAPP.UIGroupManager.ShowGroup(Group);
            }
        }
#endregion
//===========================================================================
#region  Actions related to the company detail view
//===========================================================================
        [Category("Views\\CompanyDetailView")]
        public void ShowCompanyDetailView()
        {
            ACTAPP.UICompanyManager.ShowDetailView();
        }

        [Category("Views\\CompanyDetailView")]
        public void ShowASpecificCompany()
        {
            Act.Framework.Companies.CompanyList Companies;
            Act.Framework.Companies.Company Company;
            System.Random rndNumber;
            Companies = ACTAPP.ActFramework.Companies.GetCompanies(null);
            // Same empty check as for groups; with no companies nothing is shown.
            if (Companies.Count == 0)
            {
                Interaction.MsgBox("There are no Companies in the current database");
            }
            else
            {
                rndNumber = new System.Random(DateTime.Now.Second);
                Company = Companies[rndNumber.Next(Companies.Count)];
                ACTAPP.UICompanyManager.ShowCompany(Company);
            }
        }
#endregion
//===========================================================================
#region  Actions related to the Opportunity
//===========================================================================
        [Category("Views\\OpportunityListView")]
        public void ShowOpportunityListView()
        {
            // The cast to string picks the string overload of ShowOpportunityView when passing
            // null.
            ACTAPP.UIOpportunityManager.ShowOpportunityView((string)null);
        }
#endregion
    }
}
