/*
 * Builds request messages for a set of named catalog methods and turns them into JSON, UTF-8 bytes
 * or a cache key. Each static factory sets Method and Session through the two-argument
 * constructor, then fills only the fields that method uses and leaves the rest null.
 */
using Newtonsoft.Json;
using System.Text;

namespace SolroRel.Laximo.Client
{
	public class LxRequest
	{
		public string Storage { get; set; }
		public string LxSpec { get; set; }

		public string Session { get; set; }
		public string Method { get; set; }
		public string Ssd { get; set; }
		public string Vin { get; set; }
		public string Brand { get; set; }
		public string VinOrFrame { get; set; }
		public string Frame { get; set; }
		public string FrameNo { get; set; }
		public string Catalog { get; set; }
		public string VehicleId { get; set; }
		public string CategoryId { get; set; }
		public string QuickGroupId { get; set; }
		public string UnitId { get; set; }
		/// <summary>
		/// No factory here sets this, and GetCacheKey leaves it out.
		/// </summary>
		public int RequestId { get; set; }

		/// <summary>
		/// Values stored in Method. The constant names do not always mirror their values:
		/// LX_GET_LIST_QUICK_DETAILS sends "GetQuickGroupDetails".
		/// </summary>
		public class LxMethod
		{
			public const string LX_GET_CATALOGS = "GetCatalogs";
			public const string LX_GET_VEHICLES_BY_VIN = "GetVehiclesByVin";
			public const string LX_GET_VEHICLES_BY_VIN_FRAME = "GetVehiclesByVinFrame";
			public const string LX_GET_VEHICLES_BY_FRAME = "GetVehiclesByFrame";
			public const string LX_GET_CATEGORIES = "GetCategories";
			public const string LX_GET_UNITS = "GetUnits";
			public const string LX_GET_UNIT_DETAILS = "GetUnitDetails";
			public const string LX_GET_IMAGE_MAP = "GetImageMap";
			public const string LX_GET_UNIT = "GetUnit";
			public const string LX_GET_LIST_QUICK_GROUPS = "GetQuickGroups";
			public const string LX_GET_LIST_QUICK_DETAILS = "GetQuickGroupDetails";
		}

		/// <summary>
		/// Leaves every field unset; a JSON deserializer can use it to rebuild a request.
		/// </summary>
		public LxRequest()
		{

		}

		public LxRequest(string method, string sessionGuid)
		{
			Session = sessionGuid;
			Method = method;
		}

		public static LxRequest GetCatalogs(string sessionGuid)
		{
			return new LxRequest(LxMethod.LX_GET_CATALOGS, sessionGuid);
		}

		/// <summary>
		/// Sends one combined value in VinOrFrame. GetVehicles fills Vin instead, and
		/// GetVehiclesByFrame fills Frame and FrameNo.
		/// </summary>
		public static LxRequest GetVehiclesByVinOrFrame(string sessionGuid, string VinOrFrame)
		{
			return new LxRequest(LxMethod.LX_GET_VEHICLES_BY_VIN_FRAME, sessionGuid)
			{
				VinOrFrame = VinOrFrame
			};
		}

		public static LxRequest GetVehicles(string sessionGuid, string vin)
		{
			return new LxRequest(LxMethod.LX_GET_VEHICLES_BY_VIN, sessionGuid)
			{
				Vin = vin
			};
		}

		public static LxRequest GetVehiclesByFrame(string sessionGuid, string frame, string frameNo)
		{
			return new LxRequest(LxMethod.LX_GET_VEHICLES_BY_FRAME, sessionGuid)
			{
				Frame = frame,
				FrameNo = frameNo
			};
		}

		/// <summary>
		/// Categories and units carry the same four lookup fields and differ only in Method, which
		/// is enough to keep their cache keys apart.
		/// </summary>
		public static LxRequest GetCategories(string sessionGuid, string catalogCode, string vehicleId, string categoryId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_CATEGORIES, sessionGuid)
			{
				Catalog = catalogCode,
				VehicleId = vehicleId,
				CategoryId = categoryId,
				Ssd = ssd
			};
		}

		public static LxRequest GetUnits(string sessionGuid, string catalogCode, string vehicleId, string categoryId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_UNITS, sessionGuid)
			{
				Catalog = catalogCode,
				VehicleId = vehicleId,
				CategoryId = categoryId,
				Ssd = ssd
			};
		}

		/// <summary>
		/// The three unit calls carry catalog, unit and ssd but no VehicleId, so their cache keys
		/// have an empty vehicle slot.
		/// </summary>
		public static LxRequest GetUnitDetails(string sessionGuid, string catalogCode, string unitId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_UNIT_DETAILS, sessionGuid)
			{
				Catalog = catalogCode,
				UnitId = unitId,
				Ssd = ssd
			};
		}

		public static LxRequest GetImageMap(string sessionGuid, string catalogCode, string unitId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_IMAGE_MAP, sessionGuid)
			{
				Catalog = catalogCode,
				UnitId = unitId,
				Ssd = ssd
			};
		}

		public static LxRequest GetUnit(string sessionGuid, string catalogCode, string unitId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_UNIT, sessionGuid)
			{
				Catalog = catalogCode,
				UnitId = unitId,
				Ssd = ssd
			};
		}

		public static LxRequest GetQuickGroups(string sessionGuid, string catalogCode, string vehicleId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_LIST_QUICK_GROUPS, sessionGuid)
			{
				Catalog = catalogCode,
				VehicleId = vehicleId,
				Ssd = ssd
			};
		}

		public static LxRequest GetQuickGroupDetails(string sessionGuid, string catalogCode, string vehicleId, string quickGroupId, string ssd)
		{
			return new LxRequest(LxMethod.LX_GET_LIST_QUICK_DETAILS, sessionGuid)
			{
				Catalog = catalogCode,
				VehicleId = vehicleId,
				QuickGroupId = quickGroupId,
				Ssd = ssd
			};
		}

		/// <summary>
		/// Uses default Json.NET settings, so unset string fields appear as null in the output
		/// rather than being omitted.
		/// </summary>
		public string SerializeToString()
		{
			return JsonConvert.SerializeObject(this);
		}

		/// <summary>
		/// Session, Brand, Storage, LxSpec and RequestId are left out, so the same lookup made from
		/// different sessions shares one key. Null fields print as empty text; a GetCatalogs
		/// request, for instance, yields "lxreq:GetCatalogs" followed by ten pipe characters.
		/// </summary>
		public string GetCacheKey()
		{
			return $"lxreq:{Method}|{Vin}|{VinOrFrame}|{VehicleId}|{CategoryId}|{QuickGroupId}|{UnitId}|{Frame}|{FrameNo}|{Catalog}|{Ssd}";
		}

		public byte[] SerializeToByteArray()
		{
			return Encoding.UTF8.GetBytes(SerializeToString());
		}
	}
}
