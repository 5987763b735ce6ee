/*
 * Plain data holders for catalog, vehicle, category, unit and detail results, with no behavior of
 * their own. Some lists are created with the object and exposed through get-only properties, so
 * they are never null and are filled by adding items. Others have setters and stay null until
 * assigned. Category and ListQuickGroup hold instances of their own type to form trees, while
 * QuickGroupCategory and GetUnitResponse group units, details and image regions.
 */
using System;
using System.Collections.Generic;

namespace SolroRel.Laximo.Client
{
	public class CatalogOperation
	{
		/// <summary>
		/// Created once per instance; Fields has no setter, so this list is only added to, never
		/// replaced.
		/// </summary>
		private List<CatalogOperationName> _fields = new List<CatalogOperationName>();

		public string Description { get; set; }
		public string Kind { get; set; }
		public string Name { get; set; }
		public List<CatalogOperationName> Fields { get { return _fields; } }
	}

	public class CatalogOperationName
	{
		public string Description { get; set; }
		public string Pattern { get; set; }
		public string Name { get; set; }
	}

	public class CatalogFeature
	{
		public string Example { get; set; }
		public string Name { get; set; }
	}

	public class Catalog
	{
		private List<CatalogOperation> _operations = new List<CatalogOperation>();
		private List<CatalogFeature> _features = new List<CatalogFeature>();

		public string Brand { get; set; }
		public int CatalogId { get; set; }
		public string Version { get; set; }
		public string Code { get; set; }
		public string Name { get; set; }
		/// <summary>
		/// Both lists exist from construction, so callers add operations and features instead of
		/// assigning new lists.
		/// </summary>
		public List<CatalogOperation> Operations { get { return _operations; } }
		public List<CatalogFeature> Features { get { return _features; } }
	}

	public class DataAttribute
	{
		public string Key { get; set; }
		public string Name { get; set; }
		public string Value { get; set; }
	}

	public class VehicleInfo
	{
		private List<DataAttribute> _attributes = new List<DataAttribute>();

		public string Brand { get; set; }
		public string Catalog { get; set; }
		public string Name { get; set; }
		public string PathData { get; set; }
		public string Ssd { get; set; }
		public int VehicleId { get; set; }
		public List<DataAttribute> Attributes { get { return _attributes; } }
	}

	public class Category
	{
		public string CategoryId { get; set; }
		public string Name { get; set; }
		public string Ssd { get; set; }
		public string ParentId { get; set; }
		public bool HasChildren { get; set; }
		/// <summary>
		/// Unlike the get-only lists, Children starts null and must be assigned before items can be
		/// added, so code reading it should expect null.
		/// </summary>
		public List<Category> Children { get; set; }
	}

	public class Unit
	{
		private List<DataAttribute> _attributes = new List<DataAttribute>();
		public string Code { get; set; }
		public string Filter { get; set; }
		public string Flag { get; set; }
		public string Name { get; set; }
		public string ImageUrl { get; set; }
		public string SmallImageUrl { get; set; }
		public string Ssd { get; set; }
		public string UnitId { get; set; }
		/// <summary>
		/// Details starts null, while Attributes below is always a ready list.
		/// </summary>
		public List<UnitDetail> Details { get; set; }
		public List<DataAttribute> Attributes { get { return _attributes; } }
	}

	public class UnitDetail
	{
		private List<DataAttribute> _attributes = new List<DataAttribute>();
		public string CodeOnImage { get; set; }
		public string Filter { get; set; }
		public string Flag { get; set; }
		/// <summary>
		/// Defaults to true, so a detail counts as matching unless the flag is set to false.
		/// </summary>
		public bool IsMatch { get; set; } = true;
		public string Match { get; set; }
		public string Name { get; set; }
		public string Oem { get; set; }
		public bool IsArchived { get; set; }
		public bool HasResults { get; set; }
		public List<DataAttribute> Attributes { get { return _attributes; } }
	}

	public class ImageMap
	{
		public string Code { get; set; }
		public int Type { get; set; }
		public int x1 { get; set; }
		public int x2 { get; set; }
		public int y1 { get; set; }
		public int y2 { get; set; }
	}

	public class GetUnitResponse
	{
		public List<UnitDetail> Details { get; set; }
		public List<ImageMap> ImageMap { get; set; }
	}

	public class ListQuickGroup
	{
		public string QuickGroupId { get; set; }
		public string Name { get; set; }
		public bool HasChildren { get; set; }
		/// <summary>
		/// Starts null like Category.Children, and nests the same type to build the group tree.
		/// </summary>
		public List<ListQuickGroup> Children { get; set; }
	}

	public class QuickGroupCategory
	{
		public string CategoryId { get; set; }
		public string Name { get; set; }
		public List<Unit> Units { get; set; }
	}
}
