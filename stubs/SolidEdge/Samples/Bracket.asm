<?xml version="1.0" encoding="utf-8"?>
<!-- Stand-in for Solid Edge (not rebuilt): a hand-written assembly file of the SE stand-in (XML). -->
<AssemblyDocument>
  <PropertySets>
    <PropertySet Name="SummaryInformation">
      <Property Name="Title" Value="Bracket assembly" />
      <Property Name="Author" Value="sample" />
    </PropertySet>
    <PropertySet Name="ProjectInformation">
      <Property Name="Document Number" Value="4711-000" />
      <Property Name="Revision" Value="A" />
      <Property Name="Project Name" Value="Samples" />
    </PropertySet>
    <PropertySet Name="Custom">
      <Property Name="Material" Value="S235" />
    </PropertySet>
  </PropertySets>
  <Occurrence Name="Plate.par:1" OccurrenceFileName="Plate.par" Quantity="1" IncludeInBom="true" X="0" Y="0" Z="0" />
  <Occurrence Name="Frame.asm:1" OccurrenceFileName="Frame.asm" Quantity="1" X="0.1" Y="0" Z="0" />
  <Occurrence Name="Cover.psm:1" OccurrenceFileName="Cover.psm" Quantity="2" X="0" Y="0.05" Z="0" />
</AssemblyDocument>
