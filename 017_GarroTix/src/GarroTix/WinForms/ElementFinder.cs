/*
 * Lets a host form search OLAP levels, members or functions and pick from the results in one
 * ListView, keeping one result list per view in a dictionary. Changing the view (View, SetView,
 * the toolbar buttons or Clear) empties the list, recomputes toolbar visibility in ResetToolbar,
 * then raises OnViewChanged and OnNeedElements. The host is expected to answer with SetElements
 * and ShowElements, and to read the picks back through SelectedElements (tags) or SelectedCaptions
 * (texts) when OnSelectionChanged or OnAccept fires. Check-state changes pass lv_ItemCheck only
 * while the mouse flag or the IsKeySpaceOnListView one-shot flag is set. SetFinderForDesigner
 * switches on a mode with up/down search buttons and with accept blocked on level clicks.
 */
using System;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Threading;
using System.Drawing;
using System.Globalization;
using System.Resources;

using GarroTix.Connectors.MSOlap80.Constants;
using GarroTix.Connectors.MSOlap80.AdomdInterop.Server;
using GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions;
using GarroTix.Utility;

namespace GarroTix.WinForms
{
  #region delegati
  /// <summary>
  /// Dogada se kada korisnik aktivira pretragu korisnog skupa sadrzaja (klikom na gumb "Pretrazi").
  /// Parametri:
  /// 1. Funkcija pretrage (ElementFinderFunction)
  /// 2. Maksimalan broj elemenata u skupu rezultata (int)
  /// 3. Silkovni izraz koji zadaje uvjet pretrage (string)
  /// </summary>
  public delegate void ElementFinderSearch(ElementFinderFunction finderFunction, int limit, string criteria);
  /// <summary>
  /// Dogada se kada je promijenjen selektirani element u listi prikazanih elemenata.
  /// </summary>
  public delegate void ElementFinderSelectionChanged();
  /// <summary>
  /// Dogada se kada korisnik promijeni vrstu prikaza elemenata.
  /// Argumenti: staru vrijednost enuma view (ElementFinderView), novu vrijednost enuma view (ElementFinderView).
  /// </summary>
  public delegate void ElementFinderViewChanged(ElementFinderView oldView, ElementFinderView newView);
  /// <summary>
  /// Dogada se kada je potreban dohvat (novih) podataka za prikaz u komponenti.
  /// </summary>
  public delegate void ElementFinderNeedElements(ElementFinderView view);
  /// <summary>
  /// Dogada se kada je prihvacen novi selektirani element. Za razliku od OnSelectionChanged, OnAccept se dogada i
  /// kada se pretraga obavlja posebnim komandama.
  /// </summary>
  public delegate void ElementFinderAccept();
  /// <summary>
  /// Dogada se kada je aktiviran eventualni reset unutarnjeg stanja.
  /// </summary>
  public delegate void ElementFinderReset();
  #endregion
  /// <summary>
  /// Uređivač skupa sadržaja (eng. ElementFinder).
  /// ElementFinder je tematski zatvoren korisnički upravljač koji se sastoji od pet logičkih dijelova:
  /// 1. Alatna traka za pretragu elemenata.
  ///     Konceptom slična tool alatnoj traci nazvanoj "Looking for" u kojoj se definira naziv (funkciju) pretrage, unos
  ///     vriteriija, korisničko ograničenje broja elemenata i sl.
  /// 2. Alatna traka za manipulaciju s listom (checkall, uncheckall, move up/down, itd.).
  /// 3. Alatna traka promjene vrste podatka
  ///     Koja vrsta tipa podatka se pretražuje: member ili level.
  /// 4. Dio egzekucije upita i prikaz rezultata.
  /// 5. Reset komanda.
  /// </summary>
  [DesignTimeVisible(true)]
  [ToolboxBitmap(typeof(ElementFinder), "SearchIcon")]
  public class ElementFinder : System.Windows.Forms.UserControl, ILocalization
  {
    #region API
    /// <summary>
    /// One result list per view. SetElements adds an entry on its first call for a view,
    /// GetElements returns null for a view with no entry, and Clear or the AllElements setter
    /// replace the whole dictionary.
    /// </summary>
    Dictionary<ElementFinderView, IList> allElements;
    /// <summary>
    /// Occurs when user executes search over specialized search dialog.
    /// Occurs when user "Enter" keydown on criteria value textbox.
    /// </summary>
    public event ElementFinderSearch OnSearch;

    /// <summary>
    /// Occurs when user changes selected element within elements list box.
    /// </summary>
    public event ElementFinderSelectionChanged OnSelectionChanged;

    /// <summary>
    /// Occurs when user changes presentation view (property: View).
    /// </summary>
    public event ElementFinderViewChanged OnViewChanged;

    /// <summary>
    /// Occurs when it's need to get (new) data source for component. When user executes input clear, 
    /// selects level view, executes search or selects member view.
    /// </summary>
    public event ElementFinderNeedElements OnNeedElements;

    /// <summary>
    /// Occurs when selection changed accepted.
    /// </summary>
    public event ElementFinderAccept OnAccept;

    /// <summary>
    /// Occurs when user performs reset.
    /// </summary>
    public event ElementFinderReset OnReset;
    #endregion

    /// <summary>
    /// InitializeComponent must run first because the next two calls touch its controls.
    /// ResetLocalization replaces the menu item texts before InitializeControls fills the limit
    /// list and makes Begins the current function through ResetToolbar.
    /// </summary>
    public ElementFinder()
    {
      //This call is required by the Windows.Forms Form Designer.
      InitializeComponent();
      ResetLocalization();
      //Add any initialization after the InitializeComponent() call
      InitializeControls();
      // The dictionary is created only after InitializeControls, so nothing reached from
      // InitializeControls may read allElements. The shown ResetToolbar path reads only the
      // ListView.
      allElements = new Dictionary<ElementFinderView, IList>();
    }
    #region Public properties
    /// <summary>
    /// Current search function, sent with every OnSearch. It starts as Begins and is changed by the
    /// SearchFunction setter, ResetToolbar and ResetSearchSettings.
    /// </summary>
    ElementFinderFunction finderFunction = ElementFinderFunction.Begins;
    public ElementFinderFunction FinderFunction
    {
      get { return finderFunction; }
    }
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public string SearchFunction
    {
      get { return tbFunction.Text; }
      // Maps the designer spellings "BeginsWith" and "Begins With" to "Begins", then parses the
      // name into finderFunction. Enum.Parse is outside the try, so an unknown name throws before
      // any menu item is touched.
      set
      {
        int foundIndex = -1; int index = 0;
        string foundText;
        // name for designer
        if (value == "BeginsWith" || value == "Begins With") value = "Begins";
        finderFunction = (ElementFinderFunction)Enum.Parse(typeof(ElementFinderFunction), value);
        try
        {
          // The item is matched on the raw value, not on the parsed enum, and the separator is
          // skipped because its Tag is null. For example "Contains" matches index 5 (All 0, First
          // 1, Last 2, separator 3, Begins 4, Contains 5). An alias such as "Members" parses to
          // All but matches no Tag, so the caption stays as it was.
          foreach (ToolStripItem tsi in tbFunction.DropDownItems)
          {
            if (tsi.Tag != null && tsi.Tag.ToString() == value)
            {
              foundText = tsi.Tag.ToString();
              foundIndex = index;
              break;
            }
            index += 1;
          }
          if (foundIndex > -1)
          {
            tbFunction.DefaultItem = tbFunction.DropDownItems[foundIndex];
            tbFunction.Text = tbFunction.DropDownItems[foundIndex].Text;
          }
        }
        catch (Exception Ex) { Ex.ToString(); }
      }
    }
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public string Criteria
    {
      get { return tbcCriteriaValue.Text; }
      set
      {
        // The 500-character cap is applied again on every assignment, before the text is written.
        tbcCriteriaValue.MaxLength = 500;
        tbcCriteriaValue.Text = value;
      }
    }
    public bool CriteriaFocused
    {
      get { return tbcCriteriaValue.Focused; }
    }
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public string Limit
    {
      // Returns the item's text, which is "None" for index 0 or the number's digits otherwise.
      get { return tbcLimit.SelectedItem.ToString(); }
      set
      {
        // Matches on each item's ToString. The numbers are stored boxed, so "500" selects index 5.
        // A value with no match leaves the current selection alone.
        int foundIndex = -1; int index = 0;
        foreach (object obj in tbcLimit.Items)
        {
          if (obj.ToString() == value)
          {
            foundIndex = index;
            break;
          }
          index += 1;
        }
        if (foundIndex > -1) { tbcLimit.SelectedIndex = foundIndex; }
      }
    }
    /// <summary>
    /// When true, SetView into Members raises OnSearch right after OnNeedElements.
    /// ResetSearchSettings turns it off.
    /// </summary>
    bool autoSearch = false;
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public bool AutoSearch
    {
      get { return autoSearch; }
      set { autoSearch = value; }
    }
    /// <summary>
    /// When true, SetView into Members selects the first item after OnNeedElements. If there is
    /// none, it shows a "Found 0 elements" message box.
    /// </summary>
    bool autoSelect = false;
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public bool AutoSelect
    {
      get { return autoSelect; }
      set { autoSelect = value; }
    }
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public int MaxElements
    {
      get
      {
        // Index 0 ("None") means no limit and yields int.MaxValue. Any other index converts the
        // boxed number, so the startup index 2 gives 100.
        int returnValue = int.MaxValue;
        if (tbcLimit.SelectedIndex != 0) returnValue = Convert.ToInt32(tbcLimit.SelectedItem);
        return returnValue;
      }
    }
    /// <summary>
    /// Set only by SetFinderForDesigner and never cleared in this class. It drives the up/down
    /// search button rules and the extra level-click handling.
    /// </summary>
    bool itIsDesigner = false;

    /// <summary>
    /// Host-set flags read only in designer mode. A measure hides both up and down search buttons,
    /// a top level hides the up button, and a bottom level hides the down button.
    /// </summary>
    public bool itIsMeasure = false;
    public bool itIsTopLevel = false;
    public bool itIsBottomLevel = false;
    /// <summary>
    /// Set by SetFinderForDesigner for the "Level", "Member" and "CPLevel" types, and read only by
    /// lv_MouseClick to skip OnAccept on level clicks.
    /// </summary>
    bool blokFireAccept = false;
    /// <summary>
    /// Inicijalna i dosadasnja kolekcija elemenata: 
    /// Dictionary meta podataka (data Dictionary) definirajuci View, broj elemenata i maksimalno dozvoljen broj za povratni skup.
    /// </summary>
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public Dictionary<ElementFinderView, IList> AllElements
    {
      get { return allElements; }
      set { allElements = value; }
    }
    /// <summary>
    /// IEnumerable type of property "Levels" is data source to be presented in ListBox
    /// </summary>
    public IList LevelElements { get { return GetElements(ElementFinderView.Levels); } }
    /// <summary>
    /// IEnumerable type of property "Members" is data source to be presented in ListBox
    /// </summary>
    public IList MemberElements { get { return GetElements(ElementFinderView.Members); } }
    /// <summary>
    /// Is some of the data checked or selected true or false.
    /// </summary>
    public bool HasSelectedElements
    {
      // Counts selected and checked items together, so a checked but unselected item also counts.
      get { return lv.SelectedItems.Count > 0 || lv.CheckedItems.Count > 0; }
    }
    /// <summary>
    /// Lista selektiranih elemenata - vraca IEnumerable tip podatka koji predstavlja listu selektiranih elemenata nakon pretrage a prije akceptiranja promjene. 
    /// </summary>
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public List<string> SelectedElements
    {
      // Builds a new list from each item's Tag on every read. With checkboxes on it holds the
      // checked items; otherwise the selected ones, which is at most one because MultiSelect is
      // off.
      get { return GetSelectedElements("Tag"); }
    }
    /// <summary>
    /// Lista prikazanih caption elemenata
    /// </summary>
    [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public List<string> SelectedCaptions
    {
      get
      {
        // Captions come from the same items as SelectedElements, but from Text. Past maxCaptions
        // (20) the list is cut and one summary entry is appended. For 25 captions that gives the
        // first 20 plus "...  5 more elements", 21 entries in all.
        List<string> captions = GetSelectedElements("Text");
        if (captions.Count > maxCaptions)
        {
          int left = captions.Count - maxCaptions;
          // prve maxCaptions
          List<string> newCaptions = new List<string>();
          for (int i = 0; i < maxCaptions; i++)
          {
            newCaptions.Add(captions[i]);
          }
          captions = newCaptions;
          captions.Add("...  " + left.ToString() + " more elements");
        }
        return captions;
      }
    }
    /// <summary>
    /// Starts as Members and changes only inside SetView.
    /// </summary>
    ElementFinderView view = ElementFinderView.Members;
    /// <summary>
    /// Pokazati razine ili elemente (view = način prikaza)
    /// </summary>
    public ElementFinderView View
    {
      get { return view; }
      // Assigning the current view does nothing and raises no events. Calling SetView directly
      // always rebuilds and raises them.
      set { if (view != value) SetView(value); }
    }
    /// <summary>
    /// The default All includes OnlyFunction, so ResetToolbar keeps the function, limit and
    /// criteria controls hidden until the host narrows this value. SetFinderForDesigner also shows
    /// them, but only until the next ResetToolbar.
    /// </summary>
    ElementFinderAllowedViews allowedViews = ElementFinderAllowedViews.All;
    public ElementFinderAllowedViews AllowedViews
    {
      get { return allowedViews; }
      set { allowedViews = value; }
    }
    #endregion //public properties
    #region Public methods corresponding to Setters
    /// <summary>
    /// Vrši provjeru postojanja odgovarajućeg (određenog View-om) skupa elemenata i postavlja novi skup u pripadajuću (listbox) kontrolu. 
    /// Po svakom View-u mogu se primiti i razlilitim metapodacima očitani različiti skupovi podataka u novoj listi elemenata (osvježavanje listbox-a i drugih metaupravljanja).
    /// </summary>
    public void ShowElements()
    {
      // Levels and Members go through GetElements, so a view with no list shows an empty ListView.
      // Functions indexes the dictionary directly and needs a Functions list set beforehand. Any
      // other view matches no case and leaves the ListView as it is.
      switch (view)
      {
        case ElementFinderView.Levels:
          ShowElements(LevelElements);
          break;
        case ElementFinderView.Members:
          ShowElements(MemberElements);
          break;
        case ElementFinderView.Functions:
          ShowElements(AllElements[ElementFinderView.Functions]);
          break;
      }
    }
    /// <summary>
    /// Selektira element liste po zadanom ključu; u prikazu elemenata ga i checkira.
    /// </summary>
    /// <param name="key">Key po kojem se vrši odabir elementa</param>
    public void SelectElement(string key)
    {
      // Items are keyed by their tag (see ShowElements), so the key must be an existing unique
      // name. Setting IsKeySpaceOnListView lets lv_ItemCheck accept this programmatic check.
      lv.Items[key].Selected = true;
      if (view == ElementFinderView.Members) { IsKeySpaceOnListView = true; lv.Items[key].Checked = true; IsKeySpaceOnListView = false; }
    }
    public void SelectFirstElement()
    {
      // Used by autoSelect after OnNeedElements, so it sees whatever the host's handler loaded.
      if (lv.Items != null && lv.Items.Count > 0)
      {
        lv.Items[0].Selected = true;
        if (view == ElementFinderView.Members) { IsKeySpaceOnListView = true; lv.Items[0].Checked = true; IsKeySpaceOnListView = false; }
      }
      else
      {
        MessageBox.Show("Found 0 elements");
      }
    }
    /// <summary>
    /// Obavlja popuno čišćenje alatne trake, pretragu, liste i svih pripadajućih elemenata.
    /// </summary>
    public void Clear()
    {
      // Drops every view's list, not only the current one. SetView(view) then raises OnViewChanged
      // with equal old and new views, and OnNeedElements, so the host refills.
      allElements = new Dictionary<ElementFinderView, IList>();
      lv.BeginUpdate();
      lv.CheckBoxes = false;
      lv.Items.Clear();
      lv.EndUpdate();
      SetView(view);
    }
    public void ResetSearchSettings()
    {
      // Item 0 of the drop-down is the All entry. finderFunction is set directly, so criteria and
      // limit visibility is not recomputed until the next ResetToolbar.
      tbFunction.DefaultItem = tbFunction.DropDownItems[0];
      finderFunction = ElementFinderFunction.All;
      tbFunction.Text = tbFunction.DropDownItems[0].Text;
      tbcCriteriaValue.Text = "";
      // This runs after finderFunction became All, so the limit handler sees All at index 0 and
      // does nothing. Done while the function was still First or Last, the handler would call
      // ResetToolbar.
      tbcLimit.SelectedIndex = 0;
      autoSearch = false;
    }
    /// <summary>
    /// Postavlja skup podataka (razina ili elemenata) za trenutni View.
    /// </summary>
    /// <param name="elements">IList može sadržati direktno izvršen upit nakon pretrage ili dohvata</param>
    public void SetElements(IList elements)
    {
      // On first use for a view the key is added with null and then filled below. On later calls
      // the previous list reference is dropped before the new one is stored, and the list itself
      // is left untouched.
      if (!allElements.ContainsKey(view)) allElements.Add(view, null);
      else
      {
        allElements[view] = null;
        // In designer mode a refill clears the ListView selection. The ListView still holds the
        // previous items, because only ShowElements rebuilds it.
        if (itIsDesigner) lv.SelectedItems.Clear();
      }
      allElements[view] = elements;

      // Designer button rule: up/down search appear only in Members view with a non-empty new
      // list, something selected or checked in the ListView's current items, and no measure. Top
      // and bottom flags then hide one of them.
      if (itIsDesigner)
      {
        if (view == ElementFinderView.Members)
        {
          if (elements.Count > 0)
          {
            if (SelectedElements.Count > 0 && itIsMeasure == false)
            {
              tsbExecuteSearchDown.Visible = true;
              tsbExecuteSearchUp.Visible = true;
              if (itIsTopLevel) tsbExecuteSearchUp.Visible = false;
              if (itIsBottomLevel) tsbExecuteSearchDown.Visible = false;
            }
            else
            {
              tsbExecuteSearchDown.Visible = false;
              tsbExecuteSearchUp.Visible = false;
            }
          }
          else
          {
            tsbExecuteSearchDown.Visible = false;
            tsbExecuteSearchUp.Visible = false;
          }
        }
        else
        {
          tsbExecuteSearchDown.Visible = false;
          tsbExecuteSearchUp.Visible = false;
        }
      }

    }
    /// <summary>
    /// Obavlja sve elementarne funkcije promjena View-a (čišćenje liste, property set, toolbar reset)
    /// te okida evente OnViewChanged i OnNeedElements prema maticnoj formi radi dohvata podataka.
    /// </summary>
    /// <param name="newView">Novi prikaz ElementFinder kontrole koji se dodjeljuje znacajki View </param>
    public void SetView(ElementFinderView newView)
    {
      // Order matters. The items are cleared and checkboxes set before ResetToolbar reads the
      // ListView, and events fire before focus, autoSearch and autoSelect, so a handler that calls
      // SetElements and ShowElements runs before the first item is selected.
      ElementFinderView oldView = view;
      bool checkBoxes = false;
      this.SuspendLayout();
      view = newView;
      lv.BeginUpdate();
      lv.Items.Clear();

      // Only Members view can get checkboxes, and only when the Members flag is set and neither
      // CheckBoxesOffForMember nor CheckBoxesSimpleForMember is. With the default All the Members
      // bit (1) is set and bits 8 and 16 are clear, so checkboxes are on.
      if (view == ElementFinderView.Members)
      {
        if ((allowedViews & ElementFinderAllowedViews.CheckBoxesOffForMember) == ElementFinderAllowedViews.CheckBoxesOffForMember)
        {
          checkBoxes = false;
        }
        else if ((allowedViews & ElementFinderAllowedViews.CheckBoxesSimpleForMember) == ElementFinderAllowedViews.CheckBoxesSimpleForMember)
        {
          checkBoxes = false;
        }
        else if ((allowedViews & ElementFinderAllowedViews.Members) == ElementFinderAllowedViews.Members)
        {
          checkBoxes = true;
        }
      }
      lv.CheckBoxes = checkBoxes;
      lv.EndUpdate();
      // Passes the current function and caption back in, so only the visibility follows the new
      // view and the function itself stays the same.
      ResetToolbar(finderFunction.ToString(), tbFunction.Text);
      FireViewChanged(oldView, newView);
      FireNeedElements();
      lv.Focus();
      // autoSearch runs before autoSelect, so a host that fills the list inside OnSearch has its
      // first result selected.
      if (autoSearch &&
           (newView == ElementFinderView.Members))
      {
        FireSearch();
      }
      if (autoSelect &&
           (newView == ElementFinderView.Members))
      {
        SelectFirstElement();
      }
      this.ResumeLayout();
    }
    #endregion //public methods
    #region Private methods
    /// <summary>
    /// Returns null rather than throwing when the view has no entry. ShowElements turns null into
    /// an empty list.
    /// </summary>
    private IList GetElements(ElementFinderView v)
    {
      IList returnValue = null;
      if (allElements.ContainsKey(v)) returnValue = allElements[v];
      return returnValue;
    }
    /// <summary>
    /// Pomocni odredbe preko gumbova i iz koda za komandiranje alatnom trakom
    /// </summary>
    /// <param name="functionName">Tekst funkcije pretrage u alatnoj traci</param>
    /// <param name="newCaption">Tekst funkcije pretrage zapisan u alatnoj traci</param>
    private void ResetToolbar(string functionName, string newCaption)
    {
      // Enum.Parse accepts an alias such as "GetAll" and yields All, so callers may pass any name
      // of ElementFinderFunction.
      finderFunction = (ElementFinderFunction)Enum.Parse(typeof(ElementFinderFunction), functionName);
      ResetElementToolbar();
      // Every flag test requires the whole flag. SingleMemberLevel is compared for equality, so
      // the forced Levels and Members buttons apply only when it is the sole flag.
      tbLevels.Visible = (allowedViews & ElementFinderAllowedViews.Levels) == ElementFinderAllowedViews.Levels;
      if (allowedViews == ElementFinderAllowedViews.SingleMemberLevel)
      {
        tbLevels.Visible = true;
      }
      tbLevels.Checked = view == ElementFinderView.Levels;
      tbMembers.Visible = (allowedViews & ElementFinderAllowedViews.Members) == ElementFinderAllowedViews.Members;
      // The Members button stays usable from Levels view only once a level is selected or checked,
      // which is what the host needs to load that level's members.
      tbMembers.Enabled = (view == ElementFinderView.Members || (view == ElementFinderView.Levels && HasSelectedElements));
      tbMembers.Checked = (view == ElementFinderView.Members);
      if (allowedViews == ElementFinderAllowedViews.SingleMemberLevel)
      {
        tbMembers.Visible = true;
        tbMembers.Enabled = true;
      }
      tbFunctions.Visible = (allowedViews & ElementFinderAllowedViews.Functions) == ElementFinderAllowedViews.Functions;
      tbFunctions.Checked = (view == ElementFinderView.Functions);
      // With OnlyFunction set (the default All includes it) the function button is hidden in every
      // view. For allowedViews = Members | Levels (3) it shows in Members view.
      bool ctrlVisible = (view == ElementFinderView.Members && (allowedViews & ElementFinderAllowedViews.OnlyFunction) != ElementFinderAllowedViews.OnlyFunction);
      tbFunction.Visible = ctrlVisible;
      tssLimit.Visible = tslLimit.Visible = tbcLimit.Visible = (view == ElementFinderView.Members && tbFunction.Visible == true);
      // All means no limit, so the limit resets to "None". This fires
      // tbcLimit_SelectedIndexChanged, which does nothing for All at index 0.
      if (finderFunction == ElementFinderFunction.All) tbcLimit.SelectedIndex = 0;
      // Criteria text is shown only for functions that take a value (Begins, Contains, Ends,
      // Equal, Less, Greater), not for All, First or Last.
      tslCriteria.Visible = tssCriteria.Visible = tbcCriteriaValue.Visible =
             (view == ElementFinderView.Members && finderFunction != ElementFinderFunction.Last && finderFunction != ElementFinderFunction.First &&
               finderFunction != ElementFinderFunction.All && tbFunction.Visible == true);
      tsbExecuteSearch.Visible = tbFunction.Visible;
      tbFunction.Text = newCaption;
      tbAccept.Enabled = HasSelectedElements;
    }

    /// <summary>
    /// The type string picks a layout: "Level" and "CPLevel" only block accept, "Member" blocks
    /// accept and shows the search controls without checkboxes, "Cube" shows them with checkboxes,
    /// and any other string shows them without checkboxes. The visibility set here is recomputed by
    /// the next ResetToolbar, for example on SetView.
    /// </summary>
    public void SetFinderForDesigner(string type)
    {
      itIsDesigner = true;
      if (type == "Level")
      {
        blokFireAccept = true;
      }

      else if (type == "Member")
      {
        blokFireAccept = true;
        tslCriteria.Visible = true;
        tbcCriteriaValue.Visible = true;
        tslLimit.Visible = true;
        tbcLimit.Visible = true;
        tsbExecuteSearch.Visible = true;
        tbcCriteriaValue.Enabled = true;
        tsbExecuteSearch.Enabled = true;
        tbcLimit.Enabled = true;
        lv.CheckBoxes = false;
        tbcCriteriaValue.Visible = true;
        FocusCriteria();
        tbcCriteriaValue.Focus();
      }

      else if (type == "CPLevel")
      {
        blokFireAccept = true;
      }


      else if (type == "Cube")
      {
        tslCriteria.Visible = true;
        tbcCriteriaValue.Visible = true;
        tslLimit.Visible = true;
        tbcLimit.Visible = true;
        tsbExecuteSearch.Visible = true;
        tbcCriteriaValue.Enabled = true;
        tsbExecuteSearch.Enabled = true;
        tbcLimit.Enabled = true;
        lv.CheckBoxes = true;
        FocusCriteria();
      }
      else
      {
        tslCriteria.Visible = true;
        tbcCriteriaValue.Visible = true;
        tslLimit.Visible = true;
        tbcLimit.Visible = true;
        tsbExecuteSearch.Visible = true;
        tbcCriteriaValue.Enabled = true;
        tsbExecuteSearch.Enabled = true;
        tbcLimit.Enabled = true;
        lv.CheckBoxes = false;
      }
      buttonClose.Enabled = true;
      buttonClose.Visible = true;

      buttonGoBack.Enabled = true;
      buttonGoBack.Visible = true;
    }
    /// <summary>
    /// The move buttons are always hidden. Check-all needs items, uncheck-all needs checked items,
    /// and the side strip shows only with checkboxes, so call this after changing the items or
    /// check states.
    /// </summary>
    private void ResetElementToolbar()
    {
      tbMoveDown.Visible = false;
      tbMoveUp.Visible = false;
      tssMove.Visible = tbMoveUp.Visible || tbMoveDown.Visible;
      tbCheckAll.Visible = lv.Items.Count > 0;
      tbUncheckAll.Visible = lv.CheckedItems.Count > 0;
      tsListView.Visible = lv.CheckBoxes;
    }
    /// <summary>
    /// Pomocni metod za vracanje liste selektiranih stvari (text ili key/tag indexe na selektirane stavke liste)
    /// </summary>
    /// <returns>Lista selektiranih objekata u pobočnici - ListBox</returns>
    private List<string> GetSelectedElements(string property)
    {
      // The property is read by reflection, so the name must be a ListViewItem property such as
      // "Tag" or "Text". Checkbox mode ignores the selection and reads the checked items only.
      List<string> returnElements = new List<string>();
      PropertyInfo pi = typeof(ListViewItem).GetProperty(property);
      if (lv.CheckBoxes)
      {
        foreach (ListViewItem lvi in lv.CheckedItems)
        {
          if (lvi.Checked) returnElements.Add(pi.GetValue(lvi, null).ToString());
        }
      }
      else
      {
        foreach (ListViewItem lvi in lv.SelectedItems)
        {
          returnElements.Add(pi.GetValue(lvi, null).ToString());
        }
      }
      return returnElements;
    }
    /// <summary>
    /// The close and back buttons start hidden and disabled, and only SetFinderForDesigner shows
    /// them.
    /// </summary>
    private void InitializeControls()
    {
      buttonClose.Enabled = false;
      buttonClose.Visible = false;
      buttonGoBack.Enabled = false;
      buttonGoBack.Visible = false;
      // tbcLimit
      tbcLimit.ComboBox.BeginUpdate();
      tbcLimit.ComboBox.Items.Clear();
      // Index 0 is the text "None" and the rest are boxed ints. MaxElements relies on this layout:
      // it treats index 0 as no limit and converts every other item.
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             "None"});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             50});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             100});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             200});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             300});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             500});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             1000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             2000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             3000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             20000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             30000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             50000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             100000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             200000});
      tbcLimit.ComboBox.Items.AddRange(new object[] {
             300000});
      // The handler fires while finderFunction is still Begins, so neither of its branches runs.
      // Index 2 makes 100 the starting limit.
      tbcLimit.SelectedIndex = 2;
      tbcLimit.ComboBox.EndUpdate();
      // Makes Begins the current function through the same path a menu click takes.
      ResetToolbar(tbBegins.Tag.ToString(), tbBegins.Text);
    }

    /// <summary>
    /// Pokazuje elemente u listi. Prije prikazivanja podataka cisti listu.
    /// </summary>
    /// <param name="e">IList može sadržati direktno izvršen upit nakon pretrage ili dohvata</param>
    private void ShowElements(IList e)
    {
      string foundCaption = finderFunction.ToString();
      string foundTag = finderFunction.ToString();
      foreach (ToolStripItem tsi in tbFunction.DropDown.Items)
      {
        if (tsi.Tag != null && Enum.IsDefined(typeof(ElementFinderFunction), tsi.Tag.ToString())
            && (ElementFinderFunction)Enum.Parse(typeof(ElementFinderFunction), tsi.Tag.ToString()) == finderFunction)
        {
          foundTag = tsi.Text;
          foundCaption = tsi.Tag.ToString();
          break;
        }
      }
      // Unhooked so that clearing and adding items cannot reach lv_ItemChecked. It is hooked back
      // after EndUpdate, also when the list is null.
      lv.ItemChecked -= new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      lv.BeginUpdate();
      lv.Items.Clear();
      // Sorting is off while items are added, so they go in list order. Ascending order is set
      // only afterwards, when the list qualifies.
      lv.Sorting = SortOrder.None;
      SortOrder so = SortOrder.None;
      if (e != null)
      {
        ListViewItem lvi;
        string text = null;
        string tag = null;
        for (int i = 0; i < e.Count; i++)
        {
          // The first matching type decides the text and the tag. An object that is both
          // IBaseOlapElement and IBaseObject shows its Caption, and unknown types use ToString for
          // both.
          if (e[i] is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database)
          {
            Database tmp = (Database)e[i];
            text = tag = tmp.Name;
          }
          else if (e[i] is IBaseOlapElement)
          {
            IBaseOlapElement tmp = (IBaseOlapElement)e[i];
            text = tmp.Caption;
            tag = tmp.UniqueName;
          }
          else if (e[i] is IBaseObject)
          {
            IBaseObject tmp = (IBaseObject)e[i];
            text = tmp.Name;
            tag = tmp.UniqueName;
          }
          else if (e[i] is QueryParameterSubstitutionItem)
          {
            QueryParameterSubstitutionItem tmp = (QueryParameterSubstitutionItem)e[i];
            text = tmp.MdxSubstitutionDisplayName;
            tag = tmp.MdxSubstitutionKeyName;
          }
          else
          {
            text = tag = e[i].ToString();
          }
          // The tag is used as the item key and image key and is also stored in Tag. SelectElement
          // looks items up by that key, and SelectedElements returns that tag.
          lvi = lv.Items.Add(tag, text, tag);
          lvi.Tag = tag;
        }
        // Only the first element is inspected: members of a non-measure hierarchy are sorted by
        // text, while measures and any other list keep the order they came in.
        if (e.Count > 0 && view == ElementFinderView.Members && e[0] is IHierarchy)
        {
          if (((IHierarchy)e[0]).Heirarchy.DimensionType != DimensionTypeEnum.Measure) so = SortOrder.Ascending;
        }
        lv.Sorting = so;
      }
      lv.EndUpdate();
      lv.Refresh();
      lv.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
    }

    /// <summary>
    /// Set by a click in the leftmost 24 pixels of the ListView, and consumed and cleared by
    /// lv_ItemChecked, which ignores check changes without it.
    /// </summary>
    bool chekBoxTouchedByMouse = false;
    private void lv_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
    {
      if (e != null && e.X < 24) chekBoxTouchedByMouse = true; else chekBoxTouchedByMouse = false;
      // In Levels view a click accepts unless blokFireAccept is set. In designer mode a selection
      // also raises OnSelectionChanged, and both view buttons are forced visible and enabled.
      if (view == ElementFinderView.Levels)
      {
        // In designer mode FireAccept is blocked for level clicks, and a selection raises
        // OnSelectionChanged.
        if (blokFireAccept == false)
        {
          FireAccept();
        }

        if (itIsDesigner)
        {
          if (lv.SelectedItems.Count > 0)
          {

            // Raised through FireSelectionChanged, which checks for a handler first.
            FireSelectionChanged();
          }
          if (itIsDesigner)
          {
            tbLevels.Visible = true;
            tbLevels.Enabled = true;
            tbMembers.Visible = true;
            tbMembers.Enabled = true;
          }
        }
      }
    }


    /// <summary>
    /// Obrada AKCEPTIRANJA
    /// Dogada se FireAccept
    /// Koju definira korisnik, parent forma npr.
    /// </summary>
    public bool onClosing = false;
    /// <summary>
    /// Runs in Levels view, or in any view when Enter-accept is on. With the Members flag (default
    /// All) it accepts and switches to Members. With only CheckBoxesSimpleForMember it accepts and
    /// switches outside designer mode. Otherwise it raises OnSelectionChanged and then OnAccept.
    /// </summary>
    private void lv_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
    {
      if (view == ElementFinderView.Levels || fireAcceptOnEnterInListView)
      {
        if ((allowedViews & ElementFinderAllowedViews.Members) == ElementFinderAllowedViews.Members)
        {
          FireAccept();
          SetView(ElementFinderView.Members);
        }
        else if ((allowedViews & ElementFinderAllowedViews.CheckBoxesSimpleForMember) == ElementFinderAllowedViews.CheckBoxesSimpleForMember)
        {
          FireAccept();
          if (!itIsDesigner) SetView(ElementFinderView.Members);
        }

        else
        {
          FireSelectionChanged();
          FireAccept();
        }
      }
      ResetElementToolbar();
    }
    private void lv_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      // lv_ItemChecked sets this marker while it selects the checked item, so the selection change
      // it causes fires no events here.
      if (this.Tag == "block selection change") return;
      // The flag gates only this first block, and the designer button rules below run either way.
      // When both checkbox flags are set in Members view, the two ifs raise OnAccept twice.
      if (fireAcceptOnSelectionChanged)
      {
        tbAccept.Enabled = this.HasChildren;
        if (view == ElementFinderView.Levels && (allowedViews & ElementFinderAllowedViews.Members) == ElementFinderAllowedViews.Members)
        {
          tbMembers.Enabled = true;
          FireSelectionChanged();
        }
        if (view == ElementFinderView.Members && (allowedViews & ElementFinderAllowedViews.CheckBoxesOffForMember) == ElementFinderAllowedViews.CheckBoxesOffForMember)
        {
          FireAccept();
        }
        if (view == ElementFinderView.Members && (allowedViews & ElementFinderAllowedViews.CheckBoxesSimpleForMember) == ElementFinderAllowedViews.CheckBoxesSimpleForMember)
        {
          FireAccept();
        }
        if (view == ElementFinderView.Functions)
        {
          FireSelectionChanged();
        }
        ResetElementToolbar();
      }
      // Same button rule as in SetElements, but it needs no list count and checks the measure flag
      // before the selection.
      if (itIsDesigner)
      {
        if (view == ElementFinderView.Members && itIsMeasure == false)
        {
          if (SelectedElements.Count > 0)
          {
            tsbExecuteSearchDown.Visible = true;
            tsbExecuteSearchUp.Visible = true;
            if (itIsTopLevel) tsbExecuteSearchUp.Visible = false;
            if (itIsBottomLevel) tsbExecuteSearchDown.Visible = false;
          }
          else
          {
            tsbExecuteSearchDown.Visible = false;
            tsbExecuteSearchUp.Visible = false;
          }
        }
      }
    }
    /// <summary>
    /// Obrada CheckChanged-a listBox komponente
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void lv_ItemChecked(object sender, System.Windows.Forms.ItemCheckedEventArgs e)
    {
      // Only mouse-originated checks go on. The checked item is then selected under the marker,
      // and one OnSelectionChanged follows.
      if (!chekBoxTouchedByMouse) { return; }
      else
      {
        this.Tag = "block selection change";
        e.Item.Selected = true;
        ResetElementToolbar();
        FireSelectionChanged();
        this.Tag = null;
        chekBoxTouchedByMouse = false;
      }
    }
    /// <summary>
    /// Obrada event-a click na Reset gumb
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void btnReset_Click(object sender, System.EventArgs e)
    {
      // Each uncheck sets IsKeySpaceOnListView again, because lv_ItemCheck clears it after every
      // item. OnReset fires after the selection and checks are gone, and in Levels view the list
      // is rebuilt from the stored level list.
      int index = lv.SelectedItems.Count;
      foreach (ListViewItem lvi in lv.SelectedItems)
      { lvi.Selected = false; }
      foreach (ListViewItem lvi in lv.CheckedItems)
      { IsKeySpaceOnListView = true; lvi.Checked = false; }
      index = lv.SelectedItems.Count;
      FireReset();
      index = lv.SelectedItems.Count;
      if ((view == ElementFinderView.Levels))
      {
        ShowElements(LevelElements);
      }
      index = lv.SelectedItems.Count;
      SelectedElements.Clear();
      SelectedCaptions.Clear();
    }
    /// <summary>
    /// Komanda resetiranja odabranih stvari!
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbReset_Click(object sender, System.EventArgs e)
    {
      int index = lv.SelectedItems.Count;
      foreach (ListViewItem lvi in lv.CheckedItems)
      { lvi.Checked = false; }
      // Raises OnReset without touching the selection or rebuilding the list, unlike
      // btnReset_Click.
      FireReset();
      index = lv.SelectedItems.Count;
    }
    /// <summary>
    /// Akceptiranje selekcije.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbAccept_Click(object sender, System.EventArgs e)
    {
      FireAccept();
    }
    /// <summary>
    /// Komandiranje promjene tipa podatka u TOOLbaru f-je Members
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbMembers_Click(object sender, System.EventArgs e)
    {
      // SetView has already rebuilt the list, so the count sees only what the OnNeedElements
      // handler or autoSelect selected.
      SetView(ElementFinderView.Members);
      if (itIsDesigner)
      {
        if (lv.SelectedItems.Count > 0)
        {
          tsbExecuteSearchDown.Visible = true;
          tsbExecuteSearchUp.Visible = true;
        }
      }
    }
    /// <summary>
    /// Komandiranje promjene tipa podatka u TOOLbaru f-je Levels
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbLevels_Click(object sender, System.EventArgs e)
    {
      // ResetToolbar inside SetView recomputes the view buttons from allowedViews. Designer mode
      // therefore forces them on again afterwards and keeps up/down hidden, since they apply only
      // to members.
      if (itIsDesigner)
      {
        tbLevels.Visible = true;
        tbLevels.Enabled = true;
        tbMembers.Visible = true;
        tbMembers.Enabled = true;

        tsbExecuteSearchDown.Visible = false;
        tsbExecuteSearchUp.Visible = false;
      }
      SetView(ElementFinderView.Levels);
      if (itIsDesigner)
      {
        tbLevels.Visible = true;
        tbLevels.Enabled = true;
        tbMembers.Visible = true;
        tbMembers.Enabled = true;
      }
      if (itIsDesigner)
      {
        tsbExecuteSearchDown.Visible = false;
        tsbExecuteSearchUp.Visible = false;
      }
    }
    /// <summary>
    /// Checkiranje svih u listi
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbCheckAll_Click(object sender, System.EventArgs e)
    {
      // Unhooking ItemChecked avoids one event per item. The space flag is set before each item
      // because lv_ItemCheck clears it every time, and a single OnSelectionChanged is raised at
      // the end.
      this.Cursor = Cursors.WaitCursor;
      lv.ItemChecked -= new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      lv.BeginUpdate();
      foreach (ListViewItem lvi in lv.Items)
      {
        IsKeySpaceOnListView = true;
        lvi.Checked = true;
      }
      IsKeySpaceOnListView = false;
      lv.EndUpdate();
      lv.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      ResetElementToolbar();
      FireSelectionChanged();
      this.Cursor = Cursors.Default;
    }
    /// <summary>
    /// Uncheckiranje svih u listi
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void tbUncheckAll_Click(object sender, System.EventArgs e)
    {
      // Same pattern as tbCheckAll_Click, with the flags reset after EndUpdate.
      lv.ItemChecked -= new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      this.Cursor = Cursors.WaitCursor;
      lv.BeginUpdate();
      foreach (ListViewItem lvi in lv.Items)
      {
        IsKeySpaceOnListView = true;
        lvi.Checked = false;
      }
      lv.EndUpdate();
      IsKeySpaceOnListView = false;
      lv.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      ResetElementToolbar();
      FireSelectionChanged();
      this.Cursor = Cursors.Default;
    }
    /// <summary>
    /// Logika promjene funkcije pretrage u TOOLbaru
    /// </summary>
    private void tbFunction_Click(object sender, System.EventArgs e)
    {
      // Every drop-down function item shares this handler. Its Tag carries the enum name and its
      // Text the localized caption shown on the button.
      ToolStripMenuItem tsmi = (ToolStripMenuItem)sender;
      string functionName = tsmi.Tag.ToString();
      string newCaption = tsmi.Text;
      ResetToolbar(functionName, newCaption);
    }
    private void tbMoveUp_Click(object sender, System.EventArgs e)
    {

    }
    private void tbMoveDown_Click(object sender, System.EventArgs e)
    {

    }
    /// <summary>
    /// Keeps function and limit consistent. First or Last with "None" switches to All, and All with
    /// a number switches to First: picking 100 while on All gives First with up to 100 elements.
    /// </summary>
    private void tbcLimit_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      if ((finderFunction == ElementFinderFunction.First || finderFunction == ElementFinderFunction.Last)
           && tbcLimit.SelectedIndex == 0)
      {
        ResetToolbar(tbAll.Tag.ToString(), tbAll.ToString());
      }
      else if (finderFunction == ElementFinderFunction.All && tbcLimit.SelectedIndex != 0)
      {
        ResetToolbar(tbFirst.Tag.ToString(), tbFirst.ToString());
      }
    }
    /// <summary>
    /// Opens the drop-down on a press anywhere on the split button, not only on its arrow.
    /// </summary>
    private void tbFunction_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
    {
      tbFunction.ShowDropDown();
    }
    /// <summary>
    /// Only focuses the criteria box when it is visible, because FocusCriteria checks that.
    /// </summary>
    private void ElementFinder_VisibleChanged(object sender, System.EventArgs e)
    {
      if (this.Visible)
      {
        FocusCriteria();
      }
    }
    private void tsExecuteSearch_Click(object sender, System.EventArgs e)
    {
      FireSearch();
    }
    private void ElementFinder_Resize(object sender, System.EventArgs e)
    {
      // The single column tracks the ListView width, so a 592-pixel list gets a 532-pixel column.
      lv.Columns[0].Width = lv.Width - 60;
    }
    /// <summary>
    /// Each Fire method checks for a subscriber first, so raising an event with no handler does
    /// nothing.
    /// </summary>
    private void FireSelectionChanged()
    {
      if (OnSelectionChanged != null) OnSelectionChanged();
    }
    private void FireViewChanged(ElementFinderView oldView, ElementFinderView newView)
    {
      if (OnViewChanged != null) OnViewChanged(oldView, newView);
    }
    private void FireNeedElements()
    {
      if (OnNeedElements != null) OnNeedElements(view);
    }
    private void FireSearch()
    {
      // The arguments are read at call time: MaxElements gives int.MaxValue for "None", and
      // Criteria is the raw box text.
      if (OnSearch != null) OnSearch(finderFunction, MaxElements, Criteria);
    }
    private void FireAccept()
    {
      if (OnAccept != null) OnAccept();
    }
    private void FireReset()
    {
      if (OnReset != null) OnReset();
    }

    #endregion //private methods


    #region ILocalization Members

    /// <summary>
    /// Starts at the enum default, so assigning that same value the first time does nothing.
    /// </summary>
    LanguageEnum selectedLanguage = default(LanguageEnum);
    /// <summary>
    /// Taken from the creating thread's UI culture when the control is constructed.
    /// </summary>
    CultureInfo currentCulture = Thread.CurrentThread.CurrentUICulture;
    /// <summary>
    /// Dohvat i postavljanje culture za selektirani language.
    /// </summary>
    public LanguageEnum SelectedLanguage
    {
      get { return selectedLanguage; }
      set
      {
        // Only a real change acts. The chosen culture becomes the UI culture of the whole calling
        // thread, not of this control alone, and ResetLocalization then reloads the texts.
        if (selectedLanguage != value)
        {
          selectedLanguage = value;
          if (currentCulture != null)
          {
            currentCulture = CultureInfo.CurrentCulture;
            currentCulture = CultureInfo.CreateSpecificCulture("");
          }
          switch (selectedLanguage)
          {
            case LanguageEnum.Croatian:
              currentCulture = CultureInfo.CreateSpecificCulture("hr-HR");
              break;
            case LanguageEnum.French:
              currentCulture = CultureInfo.CreateSpecificCulture("fr-FR");
              break;
            case LanguageEnum.German:
              currentCulture = CultureInfo.CreateSpecificCulture("de-DE");
              break;
            case LanguageEnum.Spanish:
              currentCulture = CultureInfo.CreateSpecificCulture("es-ES");
              break;
            default:
              currentCulture = CultureInfo.CreateSpecificCulture("");
              break;
          }
          Thread.CurrentThread.CurrentUICulture = currentCulture;
          this.ResetLocalization();
        }
      }
    }

    /// <summary>
    /// Texts come from resources, but each Tag is a fixed ElementFinderFunction name. Tags must
    /// match those names, because SearchFunction, tbFunction_Click and ShowElements parse or
    /// compare them.
    /// </summary>
    public void ResetLocalization()
    {
      tbAll.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_ALL;
      tbAll.Tag = "All";
      tbBegins.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_BEGINS;
      tbBegins.Tag = "Begins";
      tbContains.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_CONTAINS;
      tbContains.Tag = "Contains";
      tbEnds.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_ENDS;
      tbEnds.Tag = "Ends";
      tbEqual.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_EQUALS;
      tbEqual.Tag = "Equal";
      tbFirst.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_FIRST;
      tbFirst.Tag = "First";
      tbGreater.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_GREATER;
      tbGreater.Tag = "Greater";
      tbLast.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_LAST;
      tbLast.Tag = "Last";
      tbLess.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_FUNCTION_LESS;
      tbLess.Tag = "Less";

      tbLevels.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_VIEW_LEVELS;
      tbMembers.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_VIEW_MEMBERS;

      tbLevels.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_VIEW_LEVELS;
      tslCriteria.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_CAPTION_CRITERIA;

      btnReset.Text = GarroTix.WinForms.My.Resources.CubePlayerLocalization.Z00001_CAPTION_RESET;
    }
    #endregion

    /// <summary>
    /// Exceptions raised while focusing are caught here and do not reach the caller.
    /// </summary>
    public void FocusCriteria()
    {
      try
      {
        if (tbcCriteriaValue.Visible == true)
          tbcCriteriaValue.Focus();
      }
      catch (Exception ex)
      {
        Ostalo.E(ex);
      }
    }

    public bool ShowResetButton
    {
      get { return btnReset.Visible; }
      set { btnReset.Visible = value; }
    }

    /// <summary>
    /// Gates all key handling in the criteria box, both Enter and Down.
    /// </summary>
    bool fireSearchOnEnterInCriteria = true;
    public bool FireSearchOnEnterInCriteria
    {
      get { return fireSearchOnEnterInCriteria; }
      set { fireSearchOnEnterInCriteria = value; }
    }
    /// <summary>
    /// Gates the event block of lv_SelectedIndexChanged; the designer button rules there run
    /// regardless.
    /// </summary>
    bool fireAcceptOnSelectionChanged = true;
    public bool FireAcceptOnSelectionChanged
    {
      get { return fireAcceptOnSelectionChanged; }
      set { fireAcceptOnSelectionChanged = value; }
    }
    /// <summary>
    /// When true, Enter in the list accepts or searches and a double click accepts in every view,
    /// not only Levels.
    /// </summary>
    bool fireAcceptOnEnterInListView = false;
    public bool FireAcceptOnEnterInListView
    {
      get { return fireAcceptOnEnterInListView; }
      set { fireAcceptOnEnterInListView = value; }
    }
    /// <summary>
    /// Cap used by SelectedCaptions before it appends the remaining-count entry.
    /// </summary>
    const int maxCaptions = 20;
    /// <summary>
    /// Enter runs the search, and Down moves focus into the list, also selecting the first item
    /// when there are no checkboxes. Both keys are suppressed so the combo box does not handle them
    /// too.
    /// </summary>
    private void tbcCriteriaValue_KeyDown(object sender, KeyEventArgs e)
    {
      if (fireSearchOnEnterInCriteria)
      {
        bool returnValue;
        switch (e.KeyCode)
        {
          case Keys.Return:
            FireSearch();
            returnValue = true;
            break;
          case Keys.Down:
            if (lv.Items.Count > 0)
            {
              lv.Select();
              if (lv.CheckBoxes == false) lv.Items[0].Selected = true;
            }
            returnValue = true;
            break;
          default:
            returnValue = false;
            break;
        }
        e.SuppressKeyPress = returnValue;
      }
    }
    /// <summary>
    /// Space on the focused list sets the one-shot flag, so lv_ItemCheck lets the keyboard toggle
    /// through. Enter accepts when something is selected and otherwise searches.
    /// </summary>
    private void lv_KeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Space && lv.Focused) this.IsKeySpaceOnListView = true;
      if (fireAcceptOnEnterInListView)
      {
        switch (e.KeyCode)
        {
          case Keys.Return:
            if (lv.SelectedItems.Count > 0) FireAccept();
            else FireSearch();
            break;
          case Keys.Space:
            if (lv.Focused)  this.IsKeySpaceOnListView = true;
            break;
        }
      }
    }
     /// <summary>
     /// One-shot permission for the next ItemCheck. lv_ItemCheck clears it after every event, so
     /// code that changes several items sets it before each one.
     /// </summary>
     bool IsKeySpaceOnListView = false;

    private void ElementFinder_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
    {
    }
    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      base.OnKeyPress(e);      
    }

    /// <summary>
    /// Sets onClosing before OnAccept so the host's handler can tell a close from an ordinary
    /// accept. The flag is not reset here.
    /// </summary>
    private void buttonClose_Click(object sender, EventArgs e)
    {
      
      onClosing = true;
      FireAccept();
    }
    /// <summary>
    /// The flag is set before OnSearch so the handler can tell a parent search from a normal one.
    /// It is not cleared here.
    /// </summary>
    private void tsbExecuteSearchUp_Click(object sender, EventArgs e)
    {
      isSearchForParent = true;
      FireSearch();
    }

    private void tsbExecuteSearchDown_Click(object sender, EventArgs e)
    {

      isSearchForChildren = true;
      // Needs at least one selected item. It stores the string form of the first selected item for
      // the host to read after the search.
      lastSelectedElement = lv.SelectedItems[0].ToString();
      FireSearch();
    }

    string lastSelectedElement = "";
    /// <summary>
    /// Vetoes a check change unless the mouse flag or the space flag is set, by restoring the
    /// current value. Only the space flag is cleared here; lv_ItemChecked clears the mouse flag.
    /// </summary>
    private void lv_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      if (chekBoxTouchedByMouse || this.IsKeySpaceOnListView)
      { 
      }
      else
      {
        e.NewValue = e.CurrentValue;
      }
      this.IsKeySpaceOnListView = false;
    }

    /// <summary>
    /// Set by the up and down search buttons and left for the host to read and reset.
    /// </summary>
    public bool isSearchForParent = false;
    public bool isSearchForChildren = false;


    /// <summary>
    /// Set by the back button before OnAccept, so the host's handler can tell this exit apart. It
    /// is not reset here.
    /// </summary>
    public bool GoBack = false;

    private void buttonGoBack_Click(object sender, EventArgs e)
    {
      GoBack = true;
      FireAccept();
    }
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      if (disposing)
      {
        // Only the dictionary is emptied; the lists it referenced are left to whoever supplied
        // them.
        allElements.Clear();
      }
      if (!btnReset.IsDisposed)
      {
        btnReset.Dispose();
        btnReset = null;
      }
      base.Dispose(disposing);
    }
    #region Windows Form Designer generated code
    /// <summary>
    /// Controls built by InitializeComponent. lv, btnReset, buttonClose and buttonGoBack are
    /// internal, so other code in the assembly can reach them.
    /// </summary>
    private System.Windows.Forms.ToolStrip ts;
    private System.Windows.Forms.ToolStripSplitButton tbFunction;
    private System.Windows.Forms.ToolStripMenuItem tbFirst;
    private System.Windows.Forms.ToolStripMenuItem tbLast;
    private System.Windows.Forms.ToolStripMenuItem tbAll;
    private HandledToolStripComboBox tbcCriteriaValue;
    private System.Windows.Forms.ToolStripButton tsbExecuteSearch;
    private System.Windows.Forms.ToolStripSeparator tssMove;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
    private System.Windows.Forms.ToolStripMenuItem tbBegins;
    private System.Windows.Forms.ToolStripMenuItem tbContains;
    private System.Windows.Forms.ToolStripMenuItem tbEnds;
    private System.Windows.Forms.ToolStripMenuItem tbEqual;
    private System.Windows.Forms.ToolStripMenuItem tbLess;
    private System.Windows.Forms.ToolStripMenuItem tbGreater;
    private System.Windows.Forms.ToolStripLabel tslCriteria;
    private System.Windows.Forms.ToolStripLabel tslLimit;
    private System.Windows.Forms.ToolStripSeparator tssCriteria;
    private System.Windows.Forms.ToolStripSeparator tssLimit;
    private System.Windows.Forms.ToolStripSeparator tssSearch;
    internal System.Windows.Forms.ListView lv;
    private System.Windows.Forms.ColumnHeader columnHeader1;
    private System.Windows.Forms.ToolStripComboBox tbcLimit;
    private System.Windows.Forms.ToolStripButton tbLevels;
    private System.Windows.Forms.ToolStripButton tbMembers;
    private System.Windows.Forms.ToolStripSeparator tssView;
    private System.Windows.Forms.ToolStrip tsListView;
    private System.Windows.Forms.ToolStripButton tbCheckAll;
    private System.Windows.Forms.ToolStripButton tbUncheckAll;
    private System.Windows.Forms.ToolStripButton tbMoveUp;
    private System.Windows.Forms.ToolStripButton tbMoveDown;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
    private System.Windows.Forms.ToolStripButton tbReset;
    private System.Windows.Forms.ToolStripButton tbAccept;
    internal CubesPlayer.GlassButton btnReset;
    private System.Windows.Forms.ToolStripButton tbFunctions;
    internal CubesPlayer.GlassButton buttonClose;
    private System.Windows.Forms.ToolStripButton tsbExecuteSearchUp;
    private System.Windows.Forms.ToolStripButton tsbExecuteSearchDown;
    internal CubesPlayer.GlassButton buttonGoBack;
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ElementFinder));
      this.ts = new System.Windows.Forms.ToolStrip();
      this.tbReset = new System.Windows.Forms.ToolStripButton();
      this.tbAccept = new System.Windows.Forms.ToolStripButton();
      this.tbLevels = new System.Windows.Forms.ToolStripButton();
      this.tbMembers = new System.Windows.Forms.ToolStripButton();
      this.tbFunctions = new System.Windows.Forms.ToolStripButton();
      this.tssView = new System.Windows.Forms.ToolStripSeparator();
      this.tbFunction = new System.Windows.Forms.ToolStripSplitButton();
      this.tbAll = new System.Windows.Forms.ToolStripMenuItem();
      this.tbFirst = new System.Windows.Forms.ToolStripMenuItem();
      this.tbLast = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
      this.tbBegins = new System.Windows.Forms.ToolStripMenuItem();
      this.tbContains = new System.Windows.Forms.ToolStripMenuItem();
      this.tbEnds = new System.Windows.Forms.ToolStripMenuItem();
      this.tbEqual = new System.Windows.Forms.ToolStripMenuItem();
      this.tbLess = new System.Windows.Forms.ToolStripMenuItem();
      this.tbGreater = new System.Windows.Forms.ToolStripMenuItem();
      this.tssCriteria = new System.Windows.Forms.ToolStripSeparator();
      this.tslCriteria = new System.Windows.Forms.ToolStripLabel();
      this.tbcCriteriaValue = new GarroTix.WinForms.HandledToolStripComboBox();
      this.tssLimit = new System.Windows.Forms.ToolStripSeparator();
      this.tslLimit = new System.Windows.Forms.ToolStripLabel();
      this.tbcLimit = new System.Windows.Forms.ToolStripComboBox();
      this.tssSearch = new System.Windows.Forms.ToolStripSeparator();
      this.tsbExecuteSearch = new System.Windows.Forms.ToolStripButton();
      this.tsbExecuteSearchUp = new System.Windows.Forms.ToolStripButton();
      this.tsbExecuteSearchDown = new System.Windows.Forms.ToolStripButton();
      this.tssMove = new System.Windows.Forms.ToolStripSeparator();
      this.lv = new System.Windows.Forms.ListView();
      this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
      this.tsListView = new System.Windows.Forms.ToolStrip();
      this.tbCheckAll = new System.Windows.Forms.ToolStripButton();
      this.tbUncheckAll = new System.Windows.Forms.ToolStripButton();
      this.tbMoveUp = new System.Windows.Forms.ToolStripButton();
      this.tbMoveDown = new System.Windows.Forms.ToolStripButton();
      this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
      this.btnReset = new CubesPlayer.GlassButton();
      this.buttonClose = new CubesPlayer.GlassButton();
      this.buttonGoBack = new CubesPlayer.GlassButton();
      this.ts.SuspendLayout();
      this.tsListView.SuspendLayout();
      this.SuspendLayout();
      // 
      // ts
      // 
      this.ts.BackColor = System.Drawing.Color.LightSteelBlue;
      this.ts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
      this.ts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbReset,
            this.tbAccept,
            this.tbLevels,
            this.tbMembers,
            this.tbFunctions,
            this.tssView,
            this.tbFunction,
            this.tssCriteria,
            this.tslCriteria,
            this.tbcCriteriaValue,
            this.tssLimit,
            this.tslLimit,
            this.tbcLimit,
            this.tssSearch,
            this.tsbExecuteSearch,
            this.tsbExecuteSearchUp,
            this.tsbExecuteSearchDown});
      this.ts.Location = new System.Drawing.Point(0, 0);
      this.ts.Name = "ts";
      this.ts.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
      this.ts.Size = new System.Drawing.Size(615, 25);
      this.ts.TabIndex = 0;
      this.ts.Text = "toolStrip1";
      // 
      // tbReset
      // 
      this.tbReset.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
      this.tbReset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbReset.Image = global::GarroTix.WinForms.Properties.Resources.sysPromjeniPonisti;
      this.tbReset.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbReset.Name = "tbReset";
      this.tbReset.Size = new System.Drawing.Size(23, 22);
      this.tbReset.Text = "toolStripButton1";
      this.tbReset.Visible = false;
      this.tbReset.Click += new System.EventHandler(this.tbReset_Click);
      // 
      // tbAccept
      // 
      this.tbAccept.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
      this.tbAccept.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbAccept.Image = global::GarroTix.WinForms.Properties.Resources.sysPromjeniPotvrdi;
      this.tbAccept.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbAccept.Name = "tbAccept";
      this.tbAccept.Size = new System.Drawing.Size(23, 22);
      this.tbAccept.Text = "toolStripButton2";
      this.tbAccept.Visible = false;
      this.tbAccept.Click += new System.EventHandler(this.tbAccept_Click);
      // 
      // tbLevels
      // 
      this.tbLevels.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbLevels.Image = global::GarroTix.WinForms.Properties.Resources.OlapHeirarchy;
      this.tbLevels.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbLevels.Name = "tbLevels";
      this.tbLevels.Size = new System.Drawing.Size(23, 22);
      this.tbLevels.Text = "Levels";
      this.tbLevels.Click += new System.EventHandler(this.tbLevels_Click);
      // 
      // tbMembers
      // 
      this.tbMembers.Checked = true;
      this.tbMembers.CheckState = System.Windows.Forms.CheckState.Checked;
      this.tbMembers.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbMembers.Image = global::GarroTix.WinForms.Properties.Resources.OlapMember;
      this.tbMembers.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbMembers.Name = "tbMembers";
      this.tbMembers.Size = new System.Drawing.Size(23, 22);
      this.tbMembers.Text = "Members";
      this.tbMembers.Click += new System.EventHandler(this.tbMembers_Click);
      // 
      // tbFunctions
      // 
      this.tbFunctions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbFunctions.Image = ((System.Drawing.Image)(resources.GetObject("tbFunctions.Image")));
      this.tbFunctions.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbFunctions.Name = "tbFunctions";
      this.tbFunctions.Size = new System.Drawing.Size(23, 22);
      this.tbFunctions.Text = "Functions";
      this.tbFunctions.ToolTipText = "Functions";
      // 
      // tssView
      // 
      this.tssView.Name = "tssView";
      this.tssView.Size = new System.Drawing.Size(6, 25);
      // 
      // tbFunction
      // 
      this.tbFunction.AutoSize = false;
      this.tbFunction.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbAll,
            this.tbFirst,
            this.tbLast,
            this.toolStripSeparator2,
            this.tbBegins,
            this.tbContains,
            this.tbEnds,
            this.tbEqual,
            this.tbLess,
            this.tbGreater});
      this.tbFunction.Image = global::GarroTix.WinForms.Properties.Resources.Search;
      this.tbFunction.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.tbFunction.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbFunction.Name = "tbFunction";
      this.tbFunction.Size = new System.Drawing.Size(100, 22);
      this.tbFunction.Text = "(Funkcija)";
      this.tbFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.tbFunction.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tbFunction_MouseDown);
      // 
      // tbAll
      // 
      this.tbAll.Name = "tbAll";
      this.tbAll.Size = new System.Drawing.Size(139, 22);
      this.tbAll.Tag = "All";
      this.tbAll.Text = "All";
      this.tbAll.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbFirst
      // 
      this.tbFirst.Name = "tbFirst";
      this.tbFirst.Size = new System.Drawing.Size(139, 22);
      this.tbFirst.Tag = "First";
      this.tbFirst.Text = "First";
      this.tbFirst.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbLast
      // 
      this.tbLast.Name = "tbLast";
      this.tbLast.Size = new System.Drawing.Size(139, 22);
      this.tbLast.Tag = "Last";
      this.tbLast.Text = "Last";
      this.tbLast.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // toolStripSeparator2
      // 
      this.toolStripSeparator2.Name = "toolStripSeparator2";
      this.toolStripSeparator2.Size = new System.Drawing.Size(136, 6);
      // 
      // tbBegins
      // 
      this.tbBegins.Name = "tbBegins";
      this.tbBegins.Size = new System.Drawing.Size(139, 22);
      this.tbBegins.Tag = "Begins";
      this.tbBegins.Text = "Begins with";
      this.tbBegins.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbContains
      // 
      this.tbContains.Name = "tbContains";
      this.tbContains.Size = new System.Drawing.Size(139, 22);
      this.tbContains.Tag = "Contains";
      this.tbContains.Text = "Contains";
      this.tbContains.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbEnds
      // 
      this.tbEnds.Name = "tbEnds";
      this.tbEnds.Size = new System.Drawing.Size(139, 22);
      this.tbEnds.Tag = "Ends";
      this.tbEnds.Text = "Ends with";
      this.tbEnds.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbEqual
      // 
      this.tbEqual.Name = "tbEqual";
      this.tbEqual.Size = new System.Drawing.Size(139, 22);
      this.tbEqual.Tag = "Equal";
      this.tbEqual.Text = "Equal";
      this.tbEqual.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbLess
      // 
      this.tbLess.Name = "tbLess";
      this.tbLess.Size = new System.Drawing.Size(139, 22);
      this.tbLess.Tag = "Less";
      this.tbLess.Text = "Less";
      this.tbLess.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tbGreater
      // 
      this.tbGreater.Name = "tbGreater";
      this.tbGreater.Size = new System.Drawing.Size(139, 22);
      this.tbGreater.Tag = "Greater";
      this.tbGreater.Text = "Greater";
      this.tbGreater.Click += new System.EventHandler(this.tbFunction_Click);
      // 
      // tssCriteria
      // 
      this.tssCriteria.AutoSize = false;
      this.tssCriteria.BackColor = System.Drawing.Color.Transparent;
      this.tssCriteria.ForeColor = System.Drawing.SystemColors.ActiveCaption;
      this.tssCriteria.Name = "tssCriteria";
      this.tssCriteria.Size = new System.Drawing.Size(6, 15);
      this.tssCriteria.Visible = false;
      // 
      // tslCriteria
      // 
      this.tslCriteria.Name = "tslCriteria";
      this.tslCriteria.Size = new System.Drawing.Size(18, 22);
      this.tslCriteria.Text = "C:";
      this.tslCriteria.Visible = false;
      // 
      // tbcCriteriaValue
      // 
      this.tbcCriteriaValue.Name = "tbcCriteriaValue";
      this.tbcCriteriaValue.Size = new System.Drawing.Size(130, 25);
      this.tbcCriteriaValue.Visible = false;
      this.tbcCriteriaValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tbcCriteriaValue_KeyDown);
      // 
      // tssLimit
      // 
      this.tssLimit.AutoSize = false;
      this.tssLimit.ForeColor = System.Drawing.SystemColors.ActiveCaption;
      this.tssLimit.Name = "tssLimit";
      this.tssLimit.Size = new System.Drawing.Size(6, 15);
      this.tssLimit.Visible = false;
      // 
      // tslLimit
      // 
      this.tslLimit.Name = "tslLimit";
      this.tslLimit.Size = new System.Drawing.Size(32, 22);
      this.tslLimit.Text = "Limit:";
      this.tslLimit.Visible = false;
      // 
      // tbcLimit
      // 
      this.tbcLimit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.tbcLimit.IntegralHeight = false;
      this.tbcLimit.Name = "tbcLimit";
      this.tbcLimit.Size = new System.Drawing.Size(75, 25);
      this.tbcLimit.Visible = false;
      this.tbcLimit.SelectedIndexChanged += new System.EventHandler(this.tbcLimit_SelectedIndexChanged);
      // 
      // tssSearch
      // 
      this.tssSearch.AutoSize = false;
      this.tssSearch.ForeColor = System.Drawing.SystemColors.ActiveCaption;
      this.tssSearch.Name = "tssSearch";
      this.tssSearch.Size = new System.Drawing.Size(6, 15);
      this.tssSearch.Visible = false;
      // 
      // tsbExecuteSearch
      // 
      this.tsbExecuteSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tsbExecuteSearch.Image = global::GarroTix.WinForms.Properties.Resources.SearchExecute;
      this.tsbExecuteSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tsbExecuteSearch.Name = "tsbExecuteSearch";
      this.tsbExecuteSearch.Size = new System.Drawing.Size(23, 22);
      this.tsbExecuteSearch.Click += new System.EventHandler(this.tsExecuteSearch_Click);
      // 
      // tsbExecuteSearchUp
      // 
      this.tsbExecuteSearchUp.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
      this.tsbExecuteSearchUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tsbExecuteSearchUp.Image = global::GarroTix.WinForms.Properties.Resources.sysPomakniGore;
      this.tsbExecuteSearchUp.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tsbExecuteSearchUp.Name = "tsbExecuteSearchUp";
      this.tsbExecuteSearchUp.Size = new System.Drawing.Size(23, 22);
      this.tsbExecuteSearchUp.Text = "toolStripButton1";
      this.tsbExecuteSearchUp.Visible = false;
      this.tsbExecuteSearchUp.Click += new System.EventHandler(this.tsbExecuteSearchUp_Click);
      // 
      // tsbExecuteSearchDown
      // 
      this.tsbExecuteSearchDown.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
      this.tsbExecuteSearchDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tsbExecuteSearchDown.Image = global::GarroTix.WinForms.Properties.Resources.sysPomakniDolje;
      this.tsbExecuteSearchDown.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tsbExecuteSearchDown.Name = "tsbExecuteSearchDown";
      this.tsbExecuteSearchDown.Size = new System.Drawing.Size(23, 22);
      this.tsbExecuteSearchDown.Text = "toolStripButton2";
      this.tsbExecuteSearchDown.Visible = false;
      this.tsbExecuteSearchDown.Click += new System.EventHandler(this.tsbExecuteSearchDown_Click);
      // 
      // tssMove
      // 
      this.tssMove.AutoSize = false;
      this.tssMove.Name = "tssMove";
      this.tssMove.Size = new System.Drawing.Size(22, 6);
      // 
      // lv
      // 
      this.lv.BackgroundImageTiled = true;
      this.lv.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.lv.CheckBoxes = true;
      this.lv.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
      this.lv.Dock = System.Windows.Forms.DockStyle.Fill;
      this.lv.FullRowSelect = true;
      this.lv.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
      this.lv.Location = new System.Drawing.Point(0, 25);
      this.lv.MultiSelect = false;
      this.lv.Name = "lv";
      this.lv.ShowItemToolTips = true;
      this.lv.Size = new System.Drawing.Size(592, 163);
      this.lv.TabIndex = 12;
      this.lv.UseCompatibleStateImageBehavior = false;
      this.lv.View = System.Windows.Forms.View.Details;
      this.lv.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lv_ItemCheck);
      this.lv.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lv_ItemChecked);
      this.lv.SelectedIndexChanged += new System.EventHandler(this.lv_SelectedIndexChanged);
      this.lv.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lv_KeyDown);
      this.lv.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lv_MouseClick);
      this.lv.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lv_MouseDoubleClick);
      // 
      // tsListView
      // 
      this.tsListView.BackColor = System.Drawing.Color.LightSteelBlue;
      this.tsListView.Dock = System.Windows.Forms.DockStyle.Right;
      this.tsListView.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
      this.tsListView.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbCheckAll,
            this.tbUncheckAll,
            this.tssMove,
            this.tbMoveUp,
            this.tbMoveDown});
      this.tsListView.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow;
      this.tsListView.Location = new System.Drawing.Point(592, 25);
      this.tsListView.Name = "tsListView";
      this.tsListView.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
      this.tsListView.Size = new System.Drawing.Size(23, 163);
      this.tsListView.Stretch = true;
      this.tsListView.TabIndex = 13;
      this.tsListView.Text = "toolStrip1";
      // 
      // tbCheckAll
      // 
      this.tbCheckAll.AutoSize = false;
      this.tbCheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbCheckAll.Image = global::GarroTix.WinForms.Properties.Resources.sysOdaberiSve;
      this.tbCheckAll.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbCheckAll.Margin = new System.Windows.Forms.Padding(0);
      this.tbCheckAll.Name = "tbCheckAll";
      this.tbCheckAll.Size = new System.Drawing.Size(20, 20);
      this.tbCheckAll.Text = "Select all";
      this.tbCheckAll.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270;
      this.tbCheckAll.Click += new System.EventHandler(this.tbCheckAll_Click);
      // 
      // tbUncheckAll
      // 
      this.tbUncheckAll.AutoSize = false;
      this.tbUncheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbUncheckAll.Image = global::GarroTix.WinForms.Properties.Resources.sysOdaberiNista;
      this.tbUncheckAll.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbUncheckAll.Margin = new System.Windows.Forms.Padding(0);
      this.tbUncheckAll.Name = "tbUncheckAll";
      this.tbUncheckAll.Size = new System.Drawing.Size(20, 20);
      this.tbUncheckAll.Text = "Remove all selections";
      this.tbUncheckAll.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270;
      this.tbUncheckAll.Click += new System.EventHandler(this.tbUncheckAll_Click);
      // 
      // tbMoveUp
      // 
      this.tbMoveUp.AutoSize = false;
      this.tbMoveUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbMoveUp.Image = global::GarroTix.WinForms.Properties.Resources.sysPomakniGore;
      this.tbMoveUp.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbMoveUp.Margin = new System.Windows.Forms.Padding(0);
      this.tbMoveUp.Name = "tbMoveUp";
      this.tbMoveUp.Size = new System.Drawing.Size(20, 20);
      this.tbMoveUp.Text = "Move up";
      this.tbMoveUp.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270;
      this.tbMoveUp.Click += new System.EventHandler(this.tbMoveUp_Click);
      // 
      // tbMoveDown
      // 
      this.tbMoveDown.AutoSize = false;
      this.tbMoveDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
      this.tbMoveDown.Image = global::GarroTix.WinForms.Properties.Resources.sysPomakniDolje;
      this.tbMoveDown.ImageTransparentColor = System.Drawing.Color.Magenta;
      this.tbMoveDown.Margin = new System.Windows.Forms.Padding(0);
      this.tbMoveDown.Name = "tbMoveDown";
      this.tbMoveDown.Size = new System.Drawing.Size(20, 20);
      this.tbMoveDown.Text = "Move down";
      this.tbMoveDown.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270;
      this.tbMoveDown.Click += new System.EventHandler(this.tbMoveDown_Click);
      // 
      // toolStripSeparator3
      // 
      this.toolStripSeparator3.Name = "toolStripSeparator3";
      this.toolStripSeparator3.Size = new System.Drawing.Size(21, 6);
      // 
      // btnReset
      // 
      this.btnReset.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btnReset.CornerRadius = 3;
      this.btnReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.btnReset.InnerBorderColor = System.Drawing.Color.Gray;
      this.btnReset.Location = new System.Drawing.Point(553, 2);
      this.btnReset.Name = "btnReset";
      this.btnReset.Size = new System.Drawing.Size(59, 20);
      this.btnReset.TabIndex = 43;
      this.btnReset.Text = "Reset";
      this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
      // 
      // buttonClose
      // 
      this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.buttonClose.BackColor = System.Drawing.Color.DarkRed;
      this.buttonClose.CornerRadius = 3;
      this.buttonClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.buttonClose.InnerBorderColor = System.Drawing.Color.DimGray;
      this.buttonClose.Location = new System.Drawing.Point(589, 2);
      this.buttonClose.Name = "buttonClose";
      this.buttonClose.Size = new System.Drawing.Size(26, 20);
      this.buttonClose.TabIndex = 44;
      this.buttonClose.Text = "X";
      this.buttonClose.ToolTipText = "Exit";
      this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
      // 
      // buttonGoBack
      // 
      this.buttonGoBack.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.buttonGoBack.BackColor = System.Drawing.Color.DarkBlue;
      this.buttonGoBack.CornerRadius = 3;
      this.buttonGoBack.GlowColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
      this.buttonGoBack.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.buttonGoBack.InnerBorderColor = System.Drawing.Color.DimGray;
      this.buttonGoBack.Location = new System.Drawing.Point(560, 2);
      this.buttonGoBack.Name = "buttonGoBack";
      this.buttonGoBack.Size = new System.Drawing.Size(26, 20);
      this.buttonGoBack.TabIndex = 45;
      this.buttonGoBack.Text = "<";
      this.buttonGoBack.ToolTipText = "Go Previous";
      this.buttonGoBack.Click += new System.EventHandler(this.buttonGoBack_Click);
      // 
      // ElementFinder
      // 
      this.BackColor = System.Drawing.Color.White;
      this.Controls.Add(this.buttonGoBack);
      this.Controls.Add(this.buttonClose);
      this.Controls.Add(this.lv);
      this.Controls.Add(this.btnReset);
      this.Controls.Add(this.tsListView);
      this.Controls.Add(this.ts);
      this.DoubleBuffered = true;
      this.Name = "ElementFinder";
      this.Size = new System.Drawing.Size(615, 188);
      this.VisibleChanged += new System.EventHandler(this.ElementFinder_VisibleChanged);
      this.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.ElementFinder_PreviewKeyDown);
      this.Resize += new System.EventHandler(this.ElementFinder_Resize);
      this.ts.ResumeLayout(false);
      this.ts.PerformLayout();
      this.tsListView.ResumeLayout(false);
      this.tsListView.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion
  }
  #region applicationEnums

  /// <summary>
  /// Enum which defines allowed buttons in ToolStrip
  /// </summary>
  /// <remarks>
  /// If necessary can be extended to allow the host application to set its own buttons, and component CubesPlayer
  /// can recognize them. 
  /// </remarks>
  [Flags]
  public enum ElementFinderAllowedViews
  {
    /// <summary>
    /// Distinct bit values. The code tests them with (allowedViews &amp; flag) == flag, so a
    /// combination such as Members | CheckBoxesOffForMember (9) passes both tests.
    /// </summary>
    Members = 1,
    Levels = 2,
    Functions = 4,
    CheckBoxesOffForMember = 8,
    CheckBoxesSimpleForMember = 16,
    OnlyFunction = 32,
    SingleMemberLevel = 64,
    CheckBoxesComplexForMember = 128,
    /// <summary>
    /// Levels, Members, Functions, OnlyFunction and SingleMemberLevel give 1 + 2 + 4 + 32 + 64 =
    /// 103. It has no checkbox flags, so Members view gets checkboxes, while OnlyFunction hides the
    /// search function controls.
    /// </summary>
    All = Levels | Members | Functions | OnlyFunction | SingleMemberLevel,
    // Names the query parameter dialogs and the MDX IntelliSense form use: aliases where they
    // mean an existing view, own flags for the views they tell apart.
    None = 0,
    /// <summary>
    /// An alias has the same value as its target, so tests cannot tell ListOfMembers from Members,
    /// and LevelMember and Both are both 3.
    /// </summary>
    MemberItem = Members,
    Elements = Members,
    ListOfMembers = Members,
    MemberSelectionItem = Members,
    LevelsItem = Levels,
    ListOfLevels = Levels,
    LevelMember = Levels | Members,
    Both = Levels | Members,
    SingleSelection = SingleMemberLevel,
    /// <summary>
    /// Each value from here on is its own power of two, so combining these with the lower flags
    /// leaves the tests on bits 1 to 128 unchanged.
    /// </summary>
    Attributes = 256,
    Filter = 512,
    Users = 1024,
    SelectionItem = 2048,
    CustomValue = 4096,
    Hierarchies = 8192,
    Generic = 16384,
    Sets = 32768,
    Measures = 65536,
    MeasureItem = Measures,
    MDX = 131072,
    Lists = 262144,
    DimensionAndValues = 524288,
    CubeDimension = 1048576
  }
  /// <summary>
  /// Enumerated type view to describe that the view of ElementList control, shows elements or collection levels at the moment.
  /// </summary>
  public enum ElementFinderView
  {
    /// <summary>
    /// Not a flags enum. Values count from 0, and an alias equals its target, so Level and Levels
    /// are the same dictionary key in allElements.
    /// </summary>
    Levels, Members, Functions,
    // Names the query parameter dialogs use: aliases where they mean an existing view.
    Level = Levels, LevelsItem = Levels, ListOfLevels = Levels,
    Elements = Members, MembersItem = Members,
    ByFunctions = Functions,
    /// <summary>
    /// Implicit values continue from the previous member, ByFunctions (2), so Hierarchies is 3,
    /// Measures is 4 and OlapStructured is 17. ShowElements fills the list only for Levels, Members
    /// and Functions.
    /// </summary>
    Hierarchies, Hierarchy = Hierarchies, ByHierarchies = Hierarchies,
    Measures, MeasuresItem = Measures,
    ByRadio, OverView, Browser, Classic, Cube, Dimensions, Filter, Flat, Hierarchical,
    HierarchiesLevelsMembers, List, Lists, OlapStructured
  }
  /// <summary>
  /// Enumerated type to describe what is the fucntion of searching wished to be. 
  /// That function defines elements which will be selected when user executes search.
  /// <list type="*">
  /// <item> 
  /// <description>Begins - Elements in inode level which begins with a wrote letters of prefixes in search box.</description>
  /// </item> 
  /// <item> 
  /// <description>Contains - Elements in inode level which contains a wrote text in search box.</description>
  /// </item> 
  /// <item> 
  /// <description>Ends - Elements in inode level which ends with a wrote letters of postfixes in search box.</description>
  /// </item> 
  /// <item> 
  /// <description>Equal - Elements in inode which are equal with a wrote letters of postfixes in search box.</description>
  /// </item> 
  /// <item> 
  /// <description>Less - Elements in inode for which have smaller value from a wrote value in criteria search box, and wrote value must be a numeric value.</description>
  /// </item> 
  /// <item> 
  /// <description>Greater - Elements in inode for which have higher value from a wrote value in search box, and wrote value must be a numeric value.</description>
  /// </item> 
  /// <item> 
  /// <description>Last - Last element from a desired (given) inode level, in function's descriptive fourth row by default the inode level is the first one in collection.</description>
  /// </item> 
  /// <item> 
  /// <description>First - First element from the inode level, in function's descriptive fourth row by default the inode level is the first one in collection.</description>
  /// </item> 
  /// <item> 
  /// <description>All - Returns all elements from a given maximum elements level, as parameter in search function.</description>
  /// </item>
  /// </list>
  /// </summary>
  public enum ElementFinderFunction
  {
    /// <summary>
    /// All is 0 and Last is 8, and every alias on the next line is also 0. ToString of 0 may give
    /// any of these names, but Enum.Parse of any of them returns All, so the ToString and Parse
    /// round trip in SetView and ResetToolbar still works.
    /// </summary>
    All, Begins, Contains, Ends, Greater, Less, Equal, First, Last,
    // Names the query parameter dialogs use for a search that returns all elements.
    Members = All, GetElements = All, GetAll = All, AllMembers = All, AllChildren = All, FindAllHierarchies = All
  }
  #endregion
}
