<?xml version="1.0" encoding="utf-8"?>
<!-- Signal controller 1 of the VissimHost sample network; times in ms. -->
<sc id="1">
  <signaldisplays>
    <display id="1" state="RED" />
    <display id="2" state="REDAMBER" />
    <display id="3" state="GREEN" />
    <display id="4" state="AMBER" />
  </signaldisplays>
  <signalsequences>
    <signalsequence id="3" name="Red-Red/Amber-Green-Amber">
      <state display="1" defaultDuration="0" />
      <state display="2" defaultDuration="2000" />
      <state display="3" defaultDuration="0" />
      <state display="4" defaultDuration="3000" />
    </signalsequence>
  </signalsequences>
  <sgs>
    <sg id="1" />
    <sg id="2" />
  </sgs>
  <intergreenmatrices />
  <progs>
    <prog id="1" cycletime="60000" switchpoint="0" offset="0" intergreens="0" name="Base program">
      <sgs>
        <sg sg_id="1" signal_sequence="3">
          <cmds>
            <cmd display="3" begin="2000" />
            <cmd display="1" begin="25000" />
          </cmds>
          <fixedstates>
            <fixedstate display="2" duration="2000" />
            <fixedstate display="4" duration="3000" />
          </fixedstates>
        </sg>
        <sg sg_id="2" signal_sequence="3">
          <cmds>
            <cmd display="3" begin="32000" />
            <cmd display="1" begin="0" />
          </cmds>
          <fixedstates>
            <fixedstate display="2" duration="2000" />
            <fixedstate display="4" duration="3000" />
          </fixedstates>
        </sg>
      </sgs>
    </prog>
  </progs>
</sc>
