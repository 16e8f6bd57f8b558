using System;
using System.Collections;
using System.Runtime.Serialization;

using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
    /// <summary>
    /// FilterConditionBooleanFieldSpec class
    /// </summary>
    [Serializable()]
    public class BFISpec : FFilterItemSpec
    {

        /// <summary>
        /// Create Boolean FilterItemSpec 
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        public BFISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }


        /// <summary>
        /// Create Boolean FilterItemSpec with separator
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        /// <param name="separator">Separator</param>
        public BFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }




        /// <summary>
        /// Create Boolean filter item...
        /// </summary>
        /// <returns>FilterItem into UserControl</returns>
        public override IFilterItem CreateField()
        {
            // The item from this overload starts as filled (the value is given now).
            return new BooleanFieldFilter(this, true);
        }


        public BooleanFieldFilter CreateField(bool valueToCompareWith, bool isfilled)
        {
            return new BooleanFieldFilter(this, isfilled) { ValueToCompareWith = valueToCompareWith };
        }


        public BooleanFieldFilter CreateField(bool valueToCompareWith, bool isfilled, string separator)
        {
            // Setting Separator here changes it on the specification itself, so every item created
            // from this specification is affected, not only this one.
            Separator = separator;
            return new BooleanFieldFilter(this, isfilled) { ValueToCompareWith = valueToCompareWith };
        }




        /// <summary>
        /// Edit value of FilterItem
        /// </summary>
        /// <returns></returns>
        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }



        protected BFISpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }





    /// <summary>
    /// FilterConditionBooleanFieldSpec class
    /// </summary>
    [Serializable()]
    public class BFIsNullISpec : FFilterItemSpec
    {

        /// <summary>
        /// Create Boolean FilterItemSpec 
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        public BFIsNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }


        /// <summary>
        /// Create Boolean FilterItemSpec with separator
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        /// <param name="separator">Separator</param>
        public BFIsNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }




        /// <summary>
        /// Create Boolean filter item...
        /// </summary>
        /// <returns>FilterItem into UserControl</returns>
        public override IFilterItem CreateField()
        {
            return new IsNullFieldFilter(this);
        }


        public IsNullFieldFilter CreateField(bool valueToCompareWith)
        {
            return new IsNullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }


        public IsNullFieldFilter CreateField(bool valueToCompareWith, string separator)
        {
            Separator = separator;
            return new IsNullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }




        /// <summary>
        /// Edit value of FilterItem
        /// </summary>
        /// <returns></returns>
        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }



        protected BFIsNullISpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }







    /// <summary>
    /// FilterConditionBooleanFieldSpec class
    /// </summary>
    [Serializable()]
    public class BFNullISpec : FFilterItemSpec
    {

        /// <summary>
        /// Create Boolean FilterItemSpec 
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        public BFNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }


        /// <summary>
        /// Create Boolean FilterItemSpec with separator
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        /// <param name="separator">Separator</param>
        public BFNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }




        /// <summary>
        /// Create Boolean filter item...
        /// </summary>
        /// <returns>FilterItem into UserControl</returns>
        public override IFilterItem CreateField()
        {
            return new NullFieldFilter(this);
        }


        public NullFieldFilter CreateField(bool valueToCompareWith)
        {
            return new NullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }


        public NullFieldFilter CreateField(bool valueToCompareWith, string separator)
        {
            Separator = separator;
            return new NullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }




        /// <summary>
        /// Edit value of FilterItem
        /// </summary>
        /// <returns></returns>
        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }



        protected BFNullISpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }




    /// <summary>
    /// FilterConditionBooleanFieldSpec class
    /// </summary>
    [Serializable()]
    public class BFNotNullISpec : FFilterItemSpec
    {

        /// <summary>
        /// Create Boolean FilterItemSpec 
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        public BFNotNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }


        /// <summary>
        /// Create Boolean FilterItemSpec with separator
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        /// <param name="separator">Separator</param>
        public BFNotNullISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }




        /// <summary>
        /// Create Boolean filter item...
        /// </summary>
        /// <returns>FilterItem into UserControl</returns>
        public override IFilterItem CreateField()
        {
            return new NotNullFieldFilter(this);
        }


        public NotNullFieldFilter CreateField(bool valueToCompareWith)
        {
            return new NotNullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }


        public NotNullFieldFilter CreateField(bool valueToCompareWith, string separator)
        {
            Separator = separator;
            return new NotNullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }




        /// <summary>
        /// Edit value of FilterItem
        /// </summary>
        /// <returns></returns>
        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }



        protected BFNotNullISpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }




    /// <summary>
    /// FilterConditionBooleanFieldSpec class
    /// </summary>
    [Serializable()]
    public class BFIsNullIValueSpec : FFilterItemSpec
    {

        /// <summary>
        /// Create Boolean FilterItemSpec 
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        public BFIsNullIValueSpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }


        /// <summary>
        /// Create Boolean FilterItemSpec with separator
        /// </summary>
        /// <param name="specs">FilterItemsSpecs</param>
        /// <param name="map">Boolean field</param>
        /// <param name="_Title">Title</param>
        /// <param name="separator">Separator</param>
        public BFIsNullIValueSpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }




        /// <summary>
        /// Create Boolean filter item...
        /// </summary>
        /// <returns>FilterItem into UserControl</returns>
        public override IFilterItem CreateField()
        {
            return new IsNullFilter(this);
        }


        public IsNullFilter CreateField(bool valueToCompareWith)
        {
            return new IsNullFilter(this) { ValueToCompareWith = valueToCompareWith };
        }


        public IsNullFieldFilter CreateField(bool valueToCompareWith, string separator)
        {
            // This overload returns IsNullFieldFilter, not the IsNullFilter type that the other
            // overloads return.
            Separator = separator;
            return new IsNullFieldFilter(this) { ValueToCompareWith = valueToCompareWith };
        }




        /// <summary>
        /// Edit value of FilterItem
        /// </summary>
        /// <returns></returns>
        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }




        protected BFIsNullIValueSpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }




    /// <summary>
    /// Specification for checking whether a linked record exists, edited as a yes/no value. map
    /// must be an FKGuidFieldD.
    /// </summary>
    [Serializable()]
    public class BLinkIsExistISpec : FFilterItemSpec
    {
        public BLinkIsExistISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
            : base(specs, map, _Title)
        {
        }




        public override IFilterItem CreateField()
        {
            return new LinkIsExistFilter(this);
        }


        public LinkIsExistFilter CreateField(bool valueToCompareWith)
        {
            return new LinkIsExistFilter(this) { ValueToCompareWith = valueToCompareWith };
        }


        public LinkIsExistFilter CreateField(bool valueToCompareWith, string separator)
        {
            Separator = separator;
            return new LinkIsExistFilter(this) { ValueToCompareWith = valueToCompareWith };
        }




        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }




        /// <summary>
        /// Adds the tables of the linked target, so the query that uses this condition includes
        /// them. The cast throws if map is not an FKGuidFieldD.
        /// </summary>
        public override void GetMandatoryTables(Hashtable TableNames)
        {
            ((FKGuidFieldD)map).LinkTo.GetTables(TableNames);
        }


        protected BLinkIsExistISpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
