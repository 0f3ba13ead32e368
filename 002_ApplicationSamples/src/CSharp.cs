/*
 * Sample actions that drive an ACT application's user interface: showing detail views, running
 * field-based lookups, and opening randomly picked contacts, groups and companies. Every method
 * goes through ACTAPP, so the host must assign it first. Some lookup methods instead read their
 * lists from ACTFM, a separate framework instance built with the object. Field-based lookups
 * resolve a field descriptor by name and build a replacing lookup, then either store the result as
 * the application's current list or hand it to the lookup UI. Once the private bind method has
 * run, view changes reach EventResult subscribers as the current view name.
 */
#pragma warning disable 1591
using System;
using System.ComponentModel;
using Act.Framework;
using Act.UI;
using System.Runtime.CompilerServices;
using Act.Shared.Collections;
using System.Windows.Forms;
using Act.Shared;
using Act.Framework.Contacts;
using Act.Framework.Lookups;
using Act.Framework.Groups;
using Act.Framework.Companies;


namespace Application.Samples
{
	public class CSharp
	{
		public delegate void EventResultHandler(object Result);

		/// <summary>
		/// ViewChanged invokes this without a subscriber check, so a handler must be attached
		/// before binding.
		/// </summary>
		public event EventResultHandler EventResult;

		public ActApplication ACTAPP;

		/// <summary>
		/// LookupGroup, LookupCompany and the two opportunity lookups read their lists from this
		/// instance rather than from ACTAPP.ActFramework.
		/// </summary>
		public Act.Framework.ActFramework ACTFM = new Act.Framework.ActFramework();

		private void EventBindViewChangedEvent()
		{
			// Each call adds one more subscription, so binding twice makes EventResult fire twice
			// per view change; the unbind method removes one.
			ACTAPP.CurrentViewChanged += ViewChanged;
		}

		[Category("Views")]
		private void EventUnBindViewChangedEvent()
		{
			ACTAPP.CurrentViewChanged -= ViewChanged;
		}

		[Category("Views")]
		private void ViewChanged(object sender, EventArgs E)
		{
			EventResult(ACTAPP.CurrentViewName);
		}

		[Category("Views\\ContactDetailView")]
		public void ShowASpecificContact()
		{
			ContactList CL = ACTAPP.ActFramework.Contacts.GetContacts(null);
			// Seeding with the current second allows only 60 seeds, so two calls within the same
			// second pick the same index.
			Random rnd = new Random(DateTime.Now.Second);
			// Next(n) returns a value from 0 to n-1; with 10 contacts, Next(10) gives an index from
			// 0 to 9.
			Contact C = CL[rnd.Next(CL.Count)];
			ACTAPP.UIContactManager.ShowContact(C);
		}

		[Category("Views\\ContactDetailView")]
		public void ContactUniqueID()
		{
			String sID;
			// Reads the contact held in application state, not the randomly shown one.
			sID = ACTAPP.ApplicationState.CurrentContact.ID.ToString();
			MessageBox.Show(sID);
		}

		[Category("Views\\GroupDetailView")]
		public void ShowGroupDetailView()
		{
			ACTAPP.UIGroupManager.ShowDetailView();
		}

		[Category("Views\\GroupDetailView")]
		public GroupList ChangeGroupList(String sField, OperatorEnum Operator, String sValue)
		{
			GroupFieldDescriptor FD;
			GroupLookup G;
			GroupList GL;
			// Resolves the group field named by sField, which the lookup below compares against
			// sValue using Operator.
			FD = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(sField, true);
			G = ACTAPP.ActFramework.Lookups.LookupGroupsReplace(sValue, Operator, FD);
			GL = G.GetGroups(null);
			// Stores the result as the application's current group list, then returns it by
			// reading it back from state.
			ACTAPP.ApplicationState.CurrentGroupList = GL;
			return ACTAPP.ApplicationState.CurrentGroupList;
		}

		[Category("Views\\GroupDetailView")]
		public void LookupGroupOpportunities()
		{
			GroupList GL;
			Group G;
			GL = ACTFM.Groups.GetGroups(null);
			// Next(0) returns 0, so an empty list would be indexed at 0; this check avoids that.
			if (GL.Count == 0)
				MessageBox.Show("There are no Groups in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				// With 4 groups, Next(4) yields 0 to 3, always a valid index.
				G = GL[rnd.Next(GL.Count)];
				ACTAPP.UILookupManager.LookupGroupOpportunities(G);
			}
		}

		[Category("Views\\GroupDetailView")]
		public void LookupGroup()
		{
			GroupList GL;
			Group G;
			GL = ACTFM.Groups.GetGroups(null);
			if (GL.Count == 0)
				MessageBox.Show("There are no Groups in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				G = GL[rnd.Next(GL.Count)];
				ACTAPP.UILookupManager.LookupGroup(G);
			}
		}

		[Category("Views\\GroupDetailView")]
		public void LookupGroups(String sField, OperatorEnum Operator, String sValue)
		{
			GroupFieldDescriptor FD;
			GroupLookup G;
			FD = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(sField, true);
			G = ACTAPP.ActFramework.Lookups.LookupGroupsReplace(sValue, Operator, FD);
			// Unlike ChangeGroupList, this passes the resolved list to the lookup UI without
			// setting CurrentGroupList here.
			ACTAPP.UILookupManager.LookupGroups(G.GetGroups(null));
		}

		[Category("Views\\GroupDetailView")]
		public void ShowASpecificGroup()
		{
			GroupList GL;
			Group G;

			GL = ACTAPP.ActFramework.Groups.GetGroups(null);
			if (GL.Count == 0)
				MessageBox.Show("There are no Groups in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				G = GL[rnd.Next(GL.Count)];
				ACTAPP.UIGroupManager.ShowGroup(G);
			}
		}

		[Category("Views\\CompanyDetailView")]
		public void ShowCompanyDetailView()
		{
			ACTAPP.UICompanyManager.ShowDetailView();
		}

		[Category("Views\\CompanyDetailView")]
		public CompanyList ChangeCompanyList(String sField, OperatorEnum Operator, String sValue)
		{
			CompanyFieldDescriptor FD;
			CompanyLookup C;
			CompanyList CL;
			FD = ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(sField, true);
			C = ACTAPP.ActFramework.Lookups.LookupCompaniesReplace(sValue, Operator, FD);
			CL = C.GetCompanies(null);
			// Replaces the application's current company list, mirroring ChangeGroupList.
			ACTAPP.ApplicationState.CurrentCompanyList = CL;
			return ACTAPP.ApplicationState.CurrentCompanyList;
		}

		[Category("Views\\CompanyDetailView")]
		public void LookupCompany()
		{
			CompanyList CL;
			Company C;

			CL = ACTFM.Companies.GetCompanies(null);
			if (CL.Count == 0)
				MessageBox.Show("There are no companies in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				C = CL[rnd.Next(CL.Count)];
				ACTAPP.UILookupManager.LookupCompany(C);
			}
		}

		[Category("Views\\CompanyDetailView")]
		public void LookupCompanies(String sField, OperatorEnum Operator, String sValue)
		{
			CompanyFieldDescriptor FD;
			CompanyLookup C;
			FD = ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(sField, true);
			C = ACTAPP.ActFramework.Lookups.LookupCompaniesReplace(sValue, Operator, FD);
			// Passes the lookup object itself, not a resolved CompanyList as the group version
			// does.
			ACTAPP.UILookupManager.LookupCompanies(C, true);
		}

		[Category("Views\\CompanyDetailView")]
		public void LookupCompanyOpportunities()
		{
			CompanyList CL;
			Company C;
			CL = ACTFM.Companies.GetCompanies(null);
			if (CL.Count == 0)
				MessageBox.Show("There are no companies in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				C = CL[rnd.Next(CL.Count)];
				ACTAPP.UILookupManager.LookupCompanyOpportunities(C);
			}
		}

		[Category("Views\\CompanyDetailView")]
		public void ShowASpecificCompany()
		{
			// Reads companies through ACTAPP.ActFramework, unlike LookupCompany, which uses ACTFM.
			Act.Framework.Companies.CompanyList CL = ACTAPP.ActFramework.Companies.GetCompanies(null);
			if (CL.Count == 0)
				MessageBox.Show("There are no companies in the current database.");
			else
			{
				Random rnd = new Random(DateTime.Now.Second);
				Company C = CL[rnd.Next(CL.Count)];
				ACTAPP.UICompanyManager.ShowCompany(C);
			}
		}

		[Category("Views\\OpportunityListView")]
		public void ShowOpportunityListView()
		{
			// Opens the opportunity list view, passing null as the argument.
			ACTAPP.UIOpportunityManager.ShowOpportunityView(null);
		}
	}
}
