/*
 * Models incentives, their tiers and limits as database rows through the DBProjectObject base,
 * which is given each class's table name. Each type has a loading constructor that takes ids and a
 * creating constructor that takes objects and passes id 0. References to the case, fuel type or
 * parent incentive are resolved lazily from BEoptProject by id when only the id is known. Setters
 * mark IsDirty. DeepCopy clones memberwise, reattaches the copy to a new owner and calls
 * FlagAsNew(0). Save turns fields into column/value string pairs, and Incentive saves its own row
 * before its tiers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
  /// <summary>
  /// One numbered step of a tiered incentive; Number identifies it within its parent and is what
  /// Incentive.Tier searches by.
  /// </summary>
  public class IncentiveTier : DBProjectObject
  {
    private const string _tableName = "BEoptCaseIncentiveTier";
    public int IncentiveID { get; private set; }
    public int Number{get; private set;}
    private float _min;
    private float _value;
    private CommonEnums.EnumToNextTier _toNextTier;
    private Incentive _incentive;

    /// <summary>
    /// Loading constructor: _incentive stays null until the Incentive getter finds the parent by
    /// IncentiveID.
    /// </summary>
    public IncentiveTier(int id, int incentiveID, int number, float min, float value, CommonEnums.EnumToNextTier toNextTier)
      : base(id, _tableName, false)
      {
        IncentiveID = incentiveID;
        Number = number;
        _min = min;
        _value = value;
        _toNextTier = toNextTier;
      }

    /// <summary>
    /// Creating constructor: keeps the parent reference and copies the parent's ID as it is now;
    /// Save refreshes IncentiveID from the parent later.
    /// </summary>
    public IncentiveTier(Incentive aIncentive, int number, float min, float value, CommonEnums.EnumToNextTier to_next_tier)
      : base(0, _tableName, false)
      {
        _incentive = aIncentive;
        IncentiveID = aIncentive.ID;
        Number = number;
        _min = min;
        _value = value;
        _toNextTier = to_next_tier;
      }

    #region Properties
    public float Min
    {
      get { return _min; }
      set 
      {
        _min = value;
        IsDirty = true; 
      }
    }

    public float Value
    {
      get { return _value; }
      set 
      { 
        _value = value;
        IsDirty = true;
      }
    }

    public CommonEnums.EnumToNextTier ToNextTier
    {
      get { return _toNextTier; }
      set 
      {
        _toNextTier = value;
        IsDirty = true;
      }
    }

    public Incentive Incentive
    {
      get 
      {
        // Searches every incentive of every case in BEoptProject.Cases and takes the first with a
        // matching ID. A null result is not cached, so the search repeats on later reads.
        if (null == _incentive)
          // Get by IncentiveID
          _incentive = BEoptProject.Cases.SelectMany(c => c.Economics.Incentives, (c, i) => new { c, i })
                                         .Where(a => a.i.ID == this.IncentiveID)
                                         .Select(a => a.i)
                                         .FirstOrDefault();
        return _incentive; 
      }
      set
      {
        _incentive = value;
        // The value must be non-null, because value.ID is read directly.
        this.IncentiveID = value.ID;
        IsDirty = true;
      }
    }
    #endregion

    public IncentiveTier DeepCopy(Incentive aIncentive)
    {
      // MemberwiseClone copies field values, so the clone starts with the source's parent
      // reference; the setter below replaces it.
      IncentiveTier aTier = (IncentiveTier)this.MemberwiseClone();
      aTier.FlagAsNew(0);
      aTier.Incentive = aIncentive; // This marks dirty
      // FlagAsNew(0) runs again after the Incentive setter set IsDirty, so FlagAsNew's state is
      // the last one applied to the copy.
      aTier.FlagAsNew(0);
      return aTier;
    }

    public void Save()
    {
      // Re-reads the parent's ID when the stored one is 0 or differs, so a tier created before its
      // parent had an ID saves with the current one. The parent must be resolvable here, or
      // Incentive.ID throws.
      if((this.IncentiveID == 0) || (this.IncentiveID != this.Incentive.ID))
        this.IncentiveID = this.Incentive.ID;
      
      // Floats use the invariant culture, so the decimal separator is '.' whatever the machine
      // locale. The "d" format writes the enum's numeric value, not its name.
      var values = new List<Tuple<string, string>>
      {
        Tuple.Create("CaseIncentiveID", IncentiveID.ToString()),
        Tuple.Create("Number", Number.ToString()),
        Tuple.Create("Min", _min.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("Value", _value.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("ToNextTier", _toNextTier.ToString("d"))
      };
      
      base.Save(values);
    }
  }
  
  /// <summary>
  /// Per-case cap on an incentive entity, optionally for one fuel type. MaxAmount and MaxPercent
  /// are nullable, and null is kept as "no value".
  /// </summary>
  public class IncentiveLimit : DBProjectObject
  {
    private const string _tableName = "BEoptCaseIncentiveLimit";

    public int CaseID { get; private set; }
    public int FuelTypeID { get; private set; }
    public CommonEnums.EnumIncentiveEntity Entity { get; private set; }
    public bool IsPV { get; private set; }
    private bool _isTaxCredit;
    private Nullable<float> _maxAmount;
    private Nullable<float> _maxPercent;
    private bool _applyToRef;
    private BEoptCase _case;
    private FuelType _fuelType;

    public IncentiveLimit(int id, int caseID, int fuelTypeID, CommonEnums.EnumIncentiveEntity entity, bool is_tax_credit, bool is_pv, Nullable<float> maxAmount, Nullable<float> maxPercent, bool applyToRef)
      : base(id, _tableName, false)
    {
      CaseID = caseID;
      Entity = entity;
      _isTaxCredit = is_tax_credit;
      IsPV = is_pv;
      _maxAmount = maxAmount;
      _maxPercent = maxPercent;
      _applyToRef = applyToRef;
      FuelTypeID = fuelTypeID;
    }

    /// <summary>
    /// Without a fuel_type, FuelTypeID stays 0, which Save writes as an empty string.
    /// </summary>
    public IncentiveLimit(BEoptCase aCase, CommonEnums.EnumIncentiveEntity entity, bool is_tax_credit, bool is_pv, bool applyToRef, FuelType fuel_type = null)
      : base(0, _tableName, false)
    {
      _case = aCase;
      CaseID = aCase.ID;
      Entity = entity;
      _isTaxCredit = is_tax_credit;
      IsPV = is_pv;
      _maxAmount = null;
      _maxPercent = null;
      _applyToRef = applyToRef;
      _fuelType = fuel_type;
      if (null != fuel_type)
        FuelTypeID = fuel_type.ID;
    }

    #region Properties
    public bool IsTaxCredit
    {
      get { return _isTaxCredit; }
      set
      {
        _isTaxCredit = value;
        IsDirty = true;
      }
    }

    public Nullable<float> MaxAmount
    {
      get { return _maxAmount; }
      set
      {
        _maxAmount = value;
        IsDirty = true;
      }
    }

    public Nullable<float> MaxPercent
    {
      get { return _maxPercent; }
      set
      {
        _maxPercent = value;
        IsDirty = true;
      }
    }

    public bool ApplyToRef
    {
      get { return _applyToRef; }
      set
      {
        _applyToRef = value;
        IsDirty = true;
      }
    }

    public BEoptCase Case
    {
      get
      {
        if (null == _case)
        {
          // Lazy lookup by CaseID, with the first match cached; a miss is not cached and is
          // retried on the next read.
          _case = (from c in BEoptProject.Cases
                  where c.ID == this.CaseID
                  select c).FirstOrDefault();
        }
        return _case;
      }
      set
      {
        _case = value;
        this.CaseID = value.ID;
        IsDirty = true;
      }
    }

    public FuelType FuelType
    {
      get
      {
        if (null == _fuelType)
        {
          // With FuelTypeID 0 this lookup only finds a fuel type whose ID is 0. A null result is
          // not cached, so the query runs on every read.
          _fuelType = (from ft in BEoptProject.FuelTypes
                       where ft.ID == FuelTypeID
                       select ft).FirstOrDefault();
        }
        return _fuelType;
      }
      // The value must be non-null, because value.ID is read.
      set
      {
        _fuelType = value;
        this.FuelTypeID = value.ID;
        IsDirty = true;
      }
    }
    #endregion

    public IncentiveLimit DeepCopy(BEoptCase aCase)
    {
      IncentiveLimit aIncentiveLimit = (IncentiveLimit)this.MemberwiseClone();
      aIncentiveLimit.FlagAsNew(0);
      // Rebinding through the setter updates both the reference and CaseID. The fuel type is
      // reassigned only when it resolves, because the setter would throw on null.
      aIncentiveLimit.Case = aCase; // This propogates dirty
      if (null != this.FuelType)
        aIncentiveLimit.FuelType = this.FuelType;
      aIncentiveLimit.FlagAsNew(0);
      return aIncentiveLimit;
    }

    public void Save()
    {
      // FuelTypeID 0 becomes an empty string. A null MaxAmount or MaxPercent becomes a null value
      // through the ?. operator. Bools are written as "1" or "0".
      var values = new List<Tuple<string, string>>
      {
        Tuple.Create("CaseID", CaseID.ToString()),
        Tuple.Create("EntityID", Entity.ToString("d")),
        Tuple.Create("FuelTypeID", (FuelTypeID == 0) ? string.Empty : FuelTypeID.ToString()),
        Tuple.Create("isTaxCredit", _isTaxCredit ? "1": "0"),
        Tuple.Create("isPV", IsPV ? "1": "0"),
        Tuple.Create("MaxAmount", _maxAmount?.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("MaxPercent", _maxPercent?.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("ApplyToRef", _applyToRef ? "1": "0")
      };
      
      base.Save(values);
    }
  }

  /// <summary>
  /// A case's incentive. Type selects how Value is interpreted (fixed amount, capacity, percent or
  /// performance), and optional tiers are kept in Tiers.
  /// </summary>
  public class Incentive : DBProjectObject
  {
    private const string _tableName = "BEoptCaseIncentive";
    public int CaseID { get; private set; }
    public int FuelTypeID { get; private set; }
    public CommonEnums.EnumIncentiveEntity Entity { get; private set; }
    public CommonEnums.EnumIncentiveType Type { get; private set; }
    public bool IsPV { get; private set; }
    /// <summary>
    /// Readonly with no setter, so the tax-credit flag is fixed at construction; MemberwiseClone
    /// still carries it into copies.
    /// </summary>
    private readonly bool _isTaxCredit;
    private bool _enabled;
    private float _value;
    private bool _useTiers;
    private CommonEnums.EnumIncentiveTierMinType _tiersMinType;
    private IList<IncentiveTier> _tiers;
    private BEoptCase _case;
    private FuelType _fuelType;
    private short _term;
    private float _escalation;
    /// <summary>
    /// Loading constructor: the tier list starts empty, so tiers need to be added after loading.
    /// </summary>
    public Incentive(int id, int caseID, int fuelTypeID, CommonEnums.EnumIncentiveEntity entity, CommonEnums.EnumIncentiveType type, bool is_tax_credit, bool is_pv, bool enabled, float value, bool useTiers, CommonEnums.EnumIncentiveTierMinType tierMinType, short term, float escalation)
      : base(id, _tableName, false)
    {
      CaseID = caseID;
      Entity = entity;
      Type = type;
      _isTaxCredit = is_tax_credit;
      IsPV = is_pv;
      _enabled = enabled;
      _value = value;
      FuelTypeID = fuelTypeID;
      _term = term;
      _escalation = escalation;
      _useTiers = useTiers;
      _tiersMinType = tierMinType;
      _tiers = new List<IncentiveTier>();
    }

    public Incentive(BEoptCase aCase, CommonEnums.EnumIncentiveEntity entity, CommonEnums.EnumIncentiveType type, bool is_tax_credit, bool is_pv, bool enabled, float value, CommonEnums.EnumIncentiveTierMinType tier_min_type, FuelType fuel_type = null, short term = 0, float escalation = 0)
      : base(0, _tableName, false)
    {
      CaseID = aCase.ID;
      _case = aCase;
      Entity = entity;
      Type = type;
      _isTaxCredit = is_tax_credit;
      IsPV = is_pv;
      _enabled = enabled;
      _value = value;
      _fuelType = fuel_type;
      if (null != fuel_type)
        FuelTypeID = fuel_type.ID;
      _term = term;
      _escalation = escalation;
      _useTiers = false;
      _tiersMinType = tier_min_type;
      // A new incentive starts with a single tier numbered 1 with min 0, value 0 and Resume, while
      // UseTiers is false. The tier holds a reference to this incentive, so it can take the
      // incentive's ID when saved.
      _tiers = new List<IncentiveTier> 
      {
        new IncentiveTier(this, 1, 0f, 0f, CommonEnums.EnumToNextTier.Resume)
      };
    }

    #region Properties
    public bool IsTaxCredit
    {
      get { return _isTaxCredit; }
    }

    public bool Enabled
    {
      get { return _enabled; }
      set
      {
        _enabled = value;
        IsDirty = true;
      }
    }

    public float Value
    {
      get { return _value; }
      set
      {
        _value = value;
        IsDirty = true;
      }
    }

    public bool UseTiers
    {
      get { return _useTiers; }
      set
      {
        _useTiers = value;
        IsDirty = true;
      }
    }

    public CommonEnums.EnumIncentiveTierMinType TiersMinType
    {
      get { return _tiersMinType; }
      set
      {
        _tiersMinType = value;
        IsDirty = true;
      }
    }

    public IList<IncentiveTier> Tiers
    {
      get { return _tiers; }
      set
      {
        // Only replacing the list marks the incentive dirty; adding to or removing from the
        // existing list does not.
        _tiers = value;
        IsDirty = true;
      }
    }

    public short Term
    {
      get { return _term; }
      set
      {
        _term = value;
        IsDirty = true;
      }
    }

    public float Escalation
    {
      get { return _escalation; }
      set
      {
        _escalation = value;
        IsDirty = true;
      }
    }

    public BEoptCase Case
    {
      get
      {
        if (null == _case)
        {
          _case = (from c in BEoptProject.Cases
                   where c.ID == this.CaseID
                   select c).FirstOrDefault();
        }
        return _case;
      }
      set
      {
        _case = value;
        this.CaseID = value.ID;
        IsDirty = true;
      }
    }

    public FuelType FuelType
    {
      get
      {
        if (null == _fuelType)
        {
          _fuelType = (from ft in BEoptProject.FuelTypes
                       where ft.ID == FuelTypeID
                       select ft).FirstOrDefault();
        }
        return _fuelType;
      }
      set
      {
        _fuelType = value;
        this.FuelTypeID = value.ID;
        IsDirty = true;
      }
    }

    // Extra properties for display
    public string ValueUnits  
    {
      get
      {
        switch (Type)
        {
          case CommonEnums.EnumIncentiveType.Fixed: return "$";
          case CommonEnums.EnumIncentiveType.Capacity: return "$/W DC";
          case CommonEnums.EnumIncentiveType.Percent: return "%";
          // "$/therm" applies only when the fuel name is exactly "Natural gas". Any other fuel, or
          // no fuel at all, gives "$/kWh".
          case CommonEnums.EnumIncentiveType.Performance: if ((FuelType != null) && (FuelType.Name == "Natural gas")) { return "$/therm"; } else { return "$/kWh"; }
          default: return string.Empty;
        }
      }
    }

    public string TypeName
    {
      get
      {
        switch (Type)
        {
          case CommonEnums.EnumIncentiveType.Fixed: return "Amount";
          case CommonEnums.EnumIncentiveType.Capacity: return "Capacity";
          case CommonEnums.EnumIncentiveType.Percent: return "Percent of Capital Cost";
          case CommonEnums.EnumIncentiveType.Performance: return "Simulated Performance";
          default: return string.Empty;
        }
      }
    }

    public string TypeTooltip
    {
      get
      {
        switch (Type)
        {
          case CommonEnums.EnumIncentiveType.Fixed: return "A fixed incentive amount";
          case CommonEnums.EnumIncentiveType.Capacity: return "A variable incentive based on PV capacity";
          case CommonEnums.EnumIncentiveType.Percent: return "A variable incentive based on the capital cost";
          case CommonEnums.EnumIncentiveType.Performance: return "A variable incentive based on simulated performance";
          default: return string.Empty;
        }
      }
    }

    public int NumDecimalDigits
    {
      get
      {
        switch (Type)
        {
          // Fixed and Percent use 2 digits, Capacity and Performance use 3, and any other type
          // uses 0.
          case CommonEnums.EnumIncentiveType.Fixed: return 2;
          case CommonEnums.EnumIncentiveType.Capacity: return 3;
          case CommonEnums.EnumIncentiveType.Percent: return 2;
          case CommonEnums.EnumIncentiveType.Performance: return 3;
          default: return 0;
        }
      }
    }

    public string ValueNumberFormat
    {
      get
      {
          switch (Type)
          {
              // In .NET numeric formatting, "P" multiplies by 100 and adds a percent sign, so a
              // stored 0.25 shows as 25 %; "N" shows the number as is.
              case CommonEnums.EnumIncentiveType.Percent: return "P";
              default: return "N";
          }
      }
    }
    #endregion

    /// <summary>
    /// Linear search that returns the first tier with the given Number, or null. With duplicate
    /// numbers the earlier one in the list wins.
    /// </summary>
    public IncentiveTier Tier(int number)
    {
      foreach (IncentiveTier aTier in Tiers)
      {
        if (aTier.Number == number)
          return aTier;
      }
      return null;
    }

    public Incentive DeepCopy(BEoptCase aCase)
    {
      Incentive aIncentive = (Incentive)this.MemberwiseClone();
      aIncentive.FlagAsNew(0);
      aIncentive.Case = aCase; // This propogates dirty
      if (null != this.FuelType)
        aIncentive.FuelType = this.FuelType;
      // A fresh list is needed because MemberwiseClone left the copy sharing the source's _tiers
      // list object; adding to it would change the source. Each tier copy is pointed at the new
      // incentive.
      aIncentive.Tiers = new List<IncentiveTier>();
      for (int i = 0; i < this.Tiers.Count; i++)
        aIncentive.Tiers.Add(Tiers[i].DeepCopy(aIncentive));
      // Called last, after the Case, FuelType and Tiers setters have set IsDirty, so FlagAsNew's
      // state is final.
      aIncentive.FlagAsNew(0);
      return aIncentive;
    }

    public void Save()
    {
      var values = new List<Tuple<string, string>>
      {
        Tuple.Create("CaseID", CaseID.ToString()),
        Tuple.Create("EntityID", Entity.ToString("d")),
        Tuple.Create("TypeID", Type.ToString("d")),
        Tuple.Create("FuelTypeID", (FuelTypeID == 0) ? string.Empty: FuelTypeID.ToString()),
        Tuple.Create("isTaxCredit", _isTaxCredit ? "1": "0"),
        Tuple.Create("isPV", IsPV ? "1": "0"),
        Tuple.Create("Enabled", _enabled ? "1": "0"),
        Tuple.Create("Value", _value.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("Term", _term.ToString()),
        Tuple.Create("Escalation", _escalation.ToString(System.Globalization.CultureInfo.InvariantCulture)),
        Tuple.Create("UseTiers", _useTiers ? "1": "0"),
        Tuple.Create("TiersMinType", _tiersMinType.ToString("d"))
      };
      
      // The incentive row is saved before the loop. Each tier's Save then re-reads its parent's
      // ID, so it sees the ID as it stands after this save.
      base.Save(values);

      foreach (IncentiveTier aIncentiveTier in Tiers)
        aIncentiveTier.Save();
    }
  }
}
