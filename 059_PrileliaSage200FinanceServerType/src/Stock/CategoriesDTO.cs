/*
 * Data contracts for stock categories: a CategoriesDTO holds a list of CategoryDTO, each with a
 * name and a list of CategoryValueDTO, and each value can point back to its category through
 * Parent. CategoryDTO is serialized with IsReference = true, so a category met again through a
 * value's Parent is written as a reference to the one already written. This lets the
 * category-value cycle be serialized.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.Stock
{   
    [DataContract]
    public class CategoriesDTO : MainBusinessDTO
    {
        public CategoriesDTO()
        {

        }

        /// <summary>
        /// Categories starts null because this constructor creates no list, unlike CategoryDTO,
        /// whose constructor fills CategoryValues.
        /// </summary>
        private List<CategoryDTO> _Categories;
        [DataMember]
        public List<CategoryDTO> Categories
        {
            get => _Categories; 
            set => _Categories = value;
        }
    }

    [DataContract(IsReference = true)]
    public class CategoryDTO
    {
        public CategoryDTO()
        {
            // Starting with an empty list lets callers add values straight away. Adding a value
            // here does not set its Parent; that link has to be assigned separately.
            CategoryValues = new List<CategoryValueDTO>();
        }



        private string _Name;
		/// <summary>
		/// Gets and sets the Name value
		/// </summary>
		[DataMember]
        [DTOField("Name", Description = "Category")]
        public string Name
        {
			get => _Name; 
			set => _Name = value;
		}

        private List<CategoryValueDTO> _CategoryValues;
        [DataMember]
        public List<CategoryValueDTO> CategoryValues
        {
            get => _CategoryValues; 
            set => _CategoryValues = value;
        }
    }

    [DataContract]
    public class CategoryValueDTO
    {
        private string _Value;
        [DataMember]
        public string Value
        {
            get => _Value; 
            set => _Value = value;
        }

        private CategoryDTO _Parent;
        [DataMember]
        public CategoryDTO Parent
        {
            get => _Parent; 
            set => _Parent = value;
        }
    }

   
}
