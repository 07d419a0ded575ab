/*
 * Holds a device's connectivity settings: how many children it may have, whether it is network
 * level, and which nLight variants it supports. The attributed properties carry display names and
 * a "Connectivity" category for a property grid. GetMaxChildrenForWire uses per-wire rules when
 * there are any and falls back to MaxChildren when there are none.
 */
using System.Collections.Generic;

namespace IXRARIX.BaseDesigner.Products
{
	public class ConnectivityProperties : DeviceProperties
	{
		public ConnectivityProperties(bool network, int children)
		{
			IsNetworkLevel = network;
			MaxChildren = children;
			PropertyType = Kind.Connectivity;
			Name = "Connectivity";

			IsnLight = true;
			IsnLightAir = false;
		}

		public ConnectivityProperties(bool network, int children, bool nlight)
		{
			IsNetworkLevel = network;
			MaxChildren = children;
			PropertyType = Kind.Connectivity;
			Name = "Connectivity";
			IsnLight = nlight;
			IsnLightAir = false;
		}

		/// <summary>
		/// This constructor leaves MaxChildren at 0 and both nLight flags false, unlike the other
		/// two, which set IsnLight.
		/// </summary>
		public ConnectivityProperties()
		{
			PropertyType = Kind.Connectivity;
			Name = "Connectivity";
		}

		[System.ComponentModel.Browsable(true), System.ComponentModel.DisplayName("Max Children"), System.ComponentModel.Category("Connectivity")]
		public int MaxChildren { get; set; }

		[System.ComponentModel.Browsable(true), System.ComponentModel.DisplayName("Network Level"), System.ComponentModel.Category("Connectivity")]
		public bool IsNetworkLevel { get; set; }

		public Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> WireConnectionRules { get; set; }

		[System.ComponentModel.Browsable(true), System.ComponentModel.DisplayName("nLight Enabled"), System.ComponentModel.Category("Connectivity")]
		public bool IsnLight { get; set; }

		[System.ComponentModel.Browsable(true), System.ComponentModel.DisplayName("nLightAir Enabled"), System.ComponentModel.Category("Connectivity")]
		public bool IsnLightAir { get; set; }

		/// <summary>
		/// With no rules dictionary, every wire gets MaxChildren. With a dictionary, a wire's limit
		/// is the Count of its rule, and a wire missing from the dictionary gets 0, so it takes no
		/// children rather than falling back to MaxChildren.
		/// </summary>
		public int GetMaxChildrenForWire(WireConnectionRule.ConnectionWire wire)
		{
			if (WireConnectionRules == null)
			{
				return MaxChildren;
			}

			if (WireConnectionRules.ContainsKey(wire))
			{
				return WireConnectionRules[wire].Count;
			}

			return 0;
		}
	}
}
