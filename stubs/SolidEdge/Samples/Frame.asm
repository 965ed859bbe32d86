<?xml version="1.0" encoding="utf-8"?>
<!-- Stand-in for Solid Edge (not rebuilt): a hand-written sub-assembly of the SE stand-in (XML). -->
<AssemblyDocument>
  <PropertySets>
    <PropertySet Name="ProjectInformation">
      <Property Name="Document Number" Value="4711-100" />
    </PropertySet>
  </PropertySets>
  <Occurrence Name="Bolt.par:1" OccurrenceFileName="Bolt.par" Quantity="4" />
  <Occurrence Name="Plate.par:2" OccurrenceFileName="Plate.par" Quantity="1" />
</AssemblyDocument>
